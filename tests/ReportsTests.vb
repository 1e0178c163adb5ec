Imports OfficeOpenXml
Imports PdfSharp.Pdf.IO
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports RalnoRo.Reporting.Sections
Imports Xunit

''' <summary>
''' Report output the way 002's reports build it, through 001's ReportHelper: the Excel sheet (a
''' cell per text box under its heading, typed values) and a label on continuous paper.
''' </summary>
Public Class ReportsTests

    ''' <summary>A report built by a function, as 002's report classes build theirs.</summary>
    Friend Class BuiltReport
        Implements IReport

        ''' <summary>
        ''' The function that builds the report is kept rather than its result, so each
        ''' GenerateReport call returns a report built anew by it.
        ''' </summary>
        Private ReadOnly _build As Func(Of RalnoRoReport)

        Public ReadOnly Property DocumentFileName As String = "Report" Implements IReport.DocumentFileName

        Public Sub New(build As Func(Of RalnoRoReport))
            _build = build
        End Sub

        Public Function GenerateReport() As RalnoRoReport Implements IReport.GenerateReport
            Return _build()
        End Function
    End Class

    <Fact>
    Public Sub Excel_gives_a_cell_per_text_box_under_its_heading_with_typed_numbers_and_dates()
        ' The columns are typed (String, Integer, Decimal, DateTime) so the sheet can be checked
        ' for numbers and dates kept as values, not as formatted text.
        Dim data As New DataTable
        data.Columns.Add("NAME", GetType(String))
        data.Columns.Add("QTY", GetType(Integer))
        data.Columns.Add("PRICE", GetType(Decimal))
        data.Columns.Add("RECEIVED", GetType(DateTime))
        ' The first name is far longer than its 80-wide column, so in print it wraps over several
        ' lines; the sheet must still hold it in one cell.
        data.Rows.Add("Gas meter G4 with a long description that wraps over several lines of its narrow column", 1200, 12.5D, New DateTime(2024, 3, 5))
        data.Rows.Add("Water meter W1", 5, 3.25D, New DateTime(2024, 4, 1))
        ' RenderAsXLSX gives the workbook as bytes, which the test opens again with EPPlus from a
        ' MemoryStream below.
        Dim xlsx = New ReportHelper(New BuiltReport(
            Function()
                Dim report = New RalnoRoReport(PageTypes.A4_Landscape, data)
                report.AddHeaderSection(New HeaderProperties With {.TitleText = "Stock", .TitleFontSize = 13})
                Dim grid As New GridSection(report.PageType, data)
                grid.AddColumn("NAME", caption:="Item name of the meter as held", width:=80)
                grid.AddColumn("QTY", caption:="Quantity", format:="{0:n0}")
                ' The .NET format strings given here are checked below as their Excel number
                ' formats: {0:n2} as #,##0.00 and {0:dd/MM/yyyy} as dd/mm/yyyy.
                grid.AddColumn("PRICE", caption:="Price", format:="{0:n2}")
                grid.AddColumn("RECEIVED", ColumnType.DateColumn, caption:="Received", format:="{0:dd/MM/yyyy}")
                report.AddSection(grid)
                Return report
            End Function)).RenderAsXLSX()

        Using package As New ExcelPackage(New IO.MemoryStream(xlsx))
            Dim sheet = package.Workbook.Worksheets(1)
            ' The Quantity heading is found by its text rather than at a fixed address, since the
            ' title rows above the grid decide where it starts; every other check counts from it,
            ' with the name column at c - 1, Price at c + 1, Received at c + 2 and the two data
            ' rows at r + 1 and r + 2.
            Dim heading = sheet.Cells.First(Function(cell) cell.Text = "Quantity")
            Dim r = heading.Start.Row, c = heading.Start.Column
            ' The two-line caption and the wrapped value stay one cell each, on the heading's row.
            Assert.Equal("Item name of the meter as held", sheet.Cells(r, c - 1).Text)
            Assert.Equal({"Price", "Received"}, {sheet.Cells(r, c + 1).Text, sheet.Cells(r, c + 2).Text})
            Assert.StartsWith("Gas meter G4 with a long", sheet.Cells(r + 1, c - 1).Text)
            Assert.Equal("Water meter W1", sheet.Cells(r + 2, c - 1).Text)
            ' Comparing Value with a Double shows the Integer 1200 was written as a number, not as
            ' the text 1,200 that {0:n0} would print.
            Assert.Equal(1200.0, sheet.Cells(r + 1, c).Value)
            Assert.Equal(5.0, sheet.Cells(r + 2, c).Value)
            Assert.Equal(3.25, sheet.Cells(r + 2, c + 1).GetValue(Of Double)())
            Assert.Equal("#,##0.00", sheet.Cells(r + 2, c + 1).Style.Numberformat.Format)
            Assert.Equal(New DateTime(2024, 4, 1), sheet.Cells(r + 2, c + 2).GetValue(Of DateTime)())
            ' Excel writes the month of a date format as mm, so dd/MM/yyyy is expected back in
            ' lower case.
            Assert.Equal("dd/mm/yyyy", sheet.Cells(r + 2, c + 2).Style.Numberformat.Format)
            ' The header section's title goes to the sheet's top-left cell.
            Assert.Equal("Stock", sheet.Cells(1, 1).Text)
        End Using
    End Sub

    <Fact>
    Public Sub Continuous_paper_label_is_one_page_as_long_as_its_content()
        Dim helper = New ReportHelper(New BuiltReport(
            Function()
                ' As the stock cage label builds it.
                Dim report = New RalnoRoReport(PageTypes.ShippingLabel_Landscape)
                ' The run of empty arguments leaves those optional parameters of AddTextSection at
                ' their defaults.
                report.AddTextSection("Northern Gas Networks", Nothing, AlignmentH.MiddleCenter, AbstractBorderType.None, False, False, 20,,,,,,,, SpacerType.Full)
                report.AddVerticalSpacerSection(1, 20)
                ' The Code128 barcode of the label's number is drawn to an image and wrapped in a
                ' Bitmap before AddImage places it centred.
                report.AddImage(New System.Drawing.Bitmap(New NetBarcode.Barcode("SC0042", NetBarcode.Type.Code128, False).GetImage), Nothing, AlignmentH.MiddleCenter, 1, 450, 200)
                report.AddTextSection("SC0042", Nothing, AlignmentH.MiddleCenter, AbstractBorderType.None, False, False, 20,,,,,,,, SpacerType.Full)
                Return report
            End Function))

        Using document = PdfReader.Open(New IO.MemoryStream(helper.RenderAsPDF()), PdfDocumentOpenMode.Import)
            ' Continuous paper grows the one page to fit the content instead of starting a second
            ' page.
            Assert.Equal(1, document.PageCount)
            Dim page = document.Pages(0)
            ' Taller than the label's paper (364 px = 273 pt) holds, shorter than an A4 sheet.
            Assert.InRange(page.Height.Point, 273, 600)
        End Using
    End Sub

    <Fact>
    Public Sub Zero_width_caption_draws_nothing_over_its_value()
        Dim data As New DataTable
        data.Columns.Add("CLIENT", GetType(String))
        data.Rows.Add("Acme Utilities")
        Dim xlsx = New ReportHelper(New BuiltReport(
            Function()
                Dim report = New RalnoRoReport(PageTypes.A4_Portrait, data)
                ' As the dispatch order's details list asks for it.
                With New ListSection(pageType:=report.PageType, dataSource:=data, fontSize:=8)
                    ' A caption width of 0 gives the caption no room at all; the checks below
                    ' expect its text nowhere in the sheet, with only the value written.
                    With .NewColumn(dataWidth:=120, captionWidth:=0, topOffset:=30)
                        .AddItem(caption:="Dispatch to Client:", field:="CLIENT")
                    End With
                    report.AddSection(.ToSection())
                End With
                Return report
            End Function)).RenderAsXLSX()

        Using package As New ExcelPackage(New IO.MemoryStream(xlsx))
            ' Every cell's text is gathered, so the checks hold wherever the list section puts its
            ' cells.
            Dim texts = package.Workbook.Worksheets(1).Cells.Select(Function(cell) cell.Text).ToList()
            Assert.Contains("Acme Utilities", texts)
            ' Searching for the word Client, not the whole caption, also catches a caption that
            ' was cut short or split across cells.
            Assert.DoesNotContain(texts, Function(t) t.Contains("Client"))
        End Using
    End Sub

End Class
