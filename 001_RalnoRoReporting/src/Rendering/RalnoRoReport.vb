' Collects report parts (a header, a footer, filter lines and body sections with spacers between
' them) and later turns them into a Telerik report that can be printed or exported as PDF, DOCX or
' XLSX bytes. The Add methods only fill the private lists and fields; nothing is laid out until a
' render or print method calls CreateBaseReport, which rebuilds the whole report from those lists
' on every call. Filter lines always come before the body, whatever order they were added in. If
' the constructor gets a data table with no rows, it adds a "no data" message and then blocks all
' later body sections. PDF output can be rotated afterwards with iText, working through temporary
' files.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Sections
Imports iText.Kernel.Pdf
Imports System.Drawing
Imports System.IO

Namespace Rendering

    ''' <summary>
    ''' An instance is a mutable builder, so two render calls produce two independent builds from
    ''' the same stored state.
    ''' </summary>
    Public Class RalnoRoReport

#Region " Private Variables "

        ''' <summary>
        ''' Only one header is kept; a later AddHeaderSection replaces the earlier one.
        ''' </summary>
        Dim _reportHeader As StandardHeader
        Dim _reportFooter As StandardFooter
        ''' <summary>
        ''' Passed to BaseReport in CreateBaseReport; stays "Report" unless DocumentFileName is set
        ''' first.
        ''' </summary>
        Dim _documentFileName As String = "Report"

        ''' <summary>
        ''' Set only by the constructor; once true, AddSection(IReportSection) drops every body
        ''' section, including spacers, but filter lines, header and footer are still accepted.
        ''' </summary>
        Private ReadOnly _isDataSourceEmpty As Boolean
        ''' <summary>
        ''' Body sections in the order added, with the spacers AddSection inserts placed between
        ''' them.
        ''' </summary>
        Private ReadOnly _reportSections As List(Of IReportSection)
        ''' <summary>
        ''' Kept apart from _reportSections so CreateBaseReport can place all filter lines ahead of
        ''' the body.
        ''' </summary>
        Private ReadOnly _filterListSections As List(Of ListSection)
#End Region

#Region " Constructors "

        ''' <summary>
        ''' The data table itself is not stored; only its row count is read, and passing Nothing
        ''' skips the empty check entirely.
        ''' </summary>
        Public Sub New(pageType As PageType, Optional mainDataSource As DataTable = Nothing)
            _reportSections = New List(Of IReportSection)
            _filterListSections = New List(Of ListSection)
            Me._PageType = pageType

            ' 1. If empty result set then display no records text
            If mainDataSource IsNot Nothing Then
                If mainDataSource.Rows.Count = 0 Then
                    ' The spacer and message are added before the flag is set because AddSection
                    ' ignores sections once _isDataSourceEmpty is true; setting the flag first
                    ' would drop the message too.
                    AddVerticalSpacerSection()
                    AddTextSection("There is no data to display on this report", alignment:=AlignmentH.MiddleCenter, isBold:=True, leftPadding:=0)
                    _isDataSourceEmpty = True
                End If
            End If
        End Sub
#End Region

#Region "Properties"

        Private _PageType As PageType

        ''' <summary>
        ''' Fixed at construction; every section created by this class is given this page type.
        ''' </summary>
        Public ReadOnly Property PageType As PageType
            Get
                Return _PageType
            End Get
        End Property

        Dim _ErrorMessage As String

        Public ReadOnly Property ErrorMessage As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Write-only; the value is read only when CreateBaseReport builds the report, so it must
        ''' be set before rendering.
        ''' </summary>
        Public WriteOnly Property DocumentFileName As String
            Set(value As String)
                _documentFileName = value
            End Set
        End Property

#End Region

#Region " Public Functions "

        ' 2. Set report header
        Friend Sub AddSection(header As StandardHeader)
            ' Picked over the IReportSection overload by the argument's compile-time type;
            ' replaces any earlier header.
            Me._reportHeader = header
        End Sub

        ' 3. Add report sections
        Public Sub AddSection(section As IReportSection, Optional spacerType As SpacerType = SpacerType.Full)
            ' If the data source is not empty then add section
            If Not _isDataSourceEmpty Then
                ' Add section
                _reportSections.Add(section)

                ' If the section is empty (list or grid) then do not add a spacer
                If section.GetType Is GetType(ListSection) Then If CBool(CType(section, ListSection).IsEmpty) Then Exit Sub
                ' The checks compare exact types, so only ListSection and GridSection themselves
                ' (not derived types) skip the spacer when empty; the empty section is still
                ' added, just with no gap after it.
                If section.GetType Is GetType(GridSection) Then If CType(section, GridSection).IsEmpty Then Exit Sub

                ' Add spacer
                ' Short spacer (1 line)
                If spacerType = SpacerType.Short Then
                    ' Short adds one spacer of height 5, Full one spacer of default height;
                    ' SpacerType.None matches no branch and adds nothing.
                    AddVerticalSpacerSection(height:=5)
                    ' One line of vertical space by default
                ElseIf spacerType = SpacerType.Full Then
                    AddVerticalSpacerSection()
                    ' Page break spacer
                ElseIf spacerType = SpacerType.PageBreak Then
                    AddVerticalSpacerSection(pageBreak:=True)
                    ' Line
                ElseIf spacerType = SpacerType.Line Then
                    ' Line inserts a full spacer first, then the horizontal line section.
                    AddVerticalSpacerSection()
                    AddVerticalLineSection()
                End If
            End If

        End Sub

        ' 4. Set footer
        Friend Sub AddSection(footer As StandardFooter)
            ' Only one footer is kept; a later call replaces it.
            Me._reportFooter = footer
        End Sub

        ' 7. Add vertical spacer
        Public Sub AddVerticalSpacerSection(Optional noOfLines As Integer = 1, Optional height As Integer? = Nothing, Optional pageBreak As Boolean = False)
            ' A count of zero or less adds nothing. Each spacer is added with SpacerType.None; any
            ' other value would make AddSection call back here and recurse without end.
            For i As Integer = 1 To noOfLines
                AddSection(New VerticalSpacerSection(_PageType, height, pageBreak), SpacerType.None)
            Next
        End Sub

        ' 8. Add vertical line
        Public Sub AddVerticalLineSection()
            ' SpacerType.None keeps the line from getting its own spacer.
            AddSection(New VerticalLineSection(_PageType, False), SpacerType.None)
        End Sub

        ' 9. Add bookmark
        Public Sub AddBookmarkSection(bookmarkText As String)
            ' Added with no spacer, so a bookmark takes no vertical room of its own beyond what
            ' its section renders.
            AddSection(New BookmarkSection(bookmarkText, _PageType), SpacerType.None)
        End Sub

        ' Set report header
        Public Sub AddHeaderSection(headerProperties As HeaderProperties)
            ' A missing scale factor gets the REPORTSV.ImageScale default before the header is
            ' built.
            If Not headerProperties.LogoScaleFactor.HasValue Then
                headerProperties.LogoScaleFactor = REPORTSV.ImageScale
            End If

            AddSection(New StandardHeader(headerProperties))
        End Sub

        ' Set footer
        Public Sub AddFooterSection(footerProperties As FooterProperties)
            AddSection(New StandardFooter(footerProperties))
        End Sub

        ' Add text
        Public Sub AddTextSection(text As String, Optional height? As Integer = Nothing, Optional alignment As AlignmentH = AlignmentH.MiddleLeft, Optional borders As AbstractBorderType = AbstractBorderType.None, Optional isBold As Boolean = False, Optional isUnderline As Boolean = False, Optional fontSize As Double? = Nothing, Optional fontColour As Color? = Nothing, Optional backColour As Color? = Nothing, Optional isHtml As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional leftPadding As Integer? = 0, Optional fontType As FontType? = Nothing, Optional spacerType As SpacerType = SpacerType.Short, Optional MarginBottom As Integer? = Nothing)
            ' Null or empty text adds nothing, not even the spacer.
            If Not String.IsNullOrEmpty(text) Then
                ' Font size falls back to 8 when not given.
                If Not fontSize.HasValue Then fontSize = 8

                ' Create text item
                Dim textItem As New TextItem With {
                    .Text = text,
                    .Presentation = New PresentationItem With {
                    .FontSize = fontSize,
                    .AlignmentH = alignment
                    }
                }

                ' Set font name
                If fontType.HasValue Then
                    ' The enum member name of fontType is used as the font name.
                    textItem.Presentation.FontName = fontType.ToString
                End If

                ' Set font colour
                If fontColour.HasValue Then
                    textItem.Presentation.FontColor = fontColour.Value
                End If

                ' Set back colour
                If backColour.HasValue Then
                    textItem.Presentation.BackColor = backColour.Value
                End If

                ' Bold
                If isBold Then
                    textItem.Presentation.Bold = True
                End If

                ' Underline
                If isUnderline Then
                    textItem.Presentation.Underline = True
                End If

                ' leftPadding must hold a value here, because .Value on an empty Integer? throws;
                ' the default of 0 satisfies this.
                Dim section As New TextSection(_PageType, textItem, leftPadding.Value, height, borders, Nothing, isHtml, pageBreakBefore, pageBreakAfter)

                ' Add section; a bottom margin replaces the spacer with a gap of that height.
                If MarginBottom.HasValue Then
                    ' Example: MarginBottom 12 adds the text with no spacer, then one spacer of
                    ' height 12, and spacerType is ignored.
                    AddSection(section, SpacerType.None)
                    AddVerticalSpacerSection(height:=MarginBottom)
                Else
                    AddSection(section, spacerType)
                End If
            End If
        End Sub

        ' Add image section
        Public Overloads Sub AddImage(image As Bitmap, Optional backgroundColour As System.Drawing.Color = Nothing, Optional alignment As Constants.AlignmentH = Constants.AlignmentH.MiddleCenter, Optional logoScaleFactor As Decimal = 1, Optional width As Integer? = Nothing, Optional height As Integer? = Nothing, Optional ByRef leftPadding As Integer = 0, Optional hideSeparatorLine As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional hasBorder As Boolean = False, Optional borderColor As Color? = Nothing, Optional borderWidth As Double? = Nothing, Optional spacerType As SpacerType = SpacerType.None)
            ' Scale that shrinks images wider than the page; narrower images keep 1, so this step
            ' never enlarges them.
            Dim ratioWidth As Decimal = 1

            If image.Width > _PageType.Width Then
                ' Example: page width 700 and image width 1400 give 0.5; with logoScaleFactor 2
                ' the section gets 0.5 × 2 = 1.
                ratioWidth = CDec(_PageType.Width / image.Width)
            End If

            Dim section As New LogoSection(_PageType, image, backgroundColour, alignment, ratioWidth * logoScaleFactor, width, height, leftPadding, hideSeparatorLine, pageBreakBefore, pageBreakAfter, hasBorder, borderWidth, borderColor)
            ' Images default to SpacerType.None, so consecutive images stack with no gap unless a
            ' spacer type is given.
            AddSection(section, spacerType)
        End Sub

        Public Overloads Sub AddImage(imageByte() As Byte, Optional backgroundColour As System.Drawing.Color = Nothing, Optional alignment As Constants.AlignmentH = Constants.AlignmentH.MiddleCenter, Optional logoScaleFactor As Decimal = 1, Optional width As Integer? = Nothing, Optional height As Integer? = Nothing, Optional ByRef leftPadding As Integer = 0, Optional hideSeparatorLine As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional hasBorder As Boolean = False, Optional borderColor As Color? = Nothing, Optional borderWidth As Double? = Nothing, Optional spacerType As SpacerType = SpacerType.None)
            ' Converts the bytes through GetBitmap, then delegates to the Bitmap overload with
            ' every other argument unchanged.
            AddImage(GetBitmap(imageByte:=imageByte), backgroundColour, alignment, logoScaleFactor, width, height, leftPadding, hideSeparatorLine, pageBreakBefore, pageBreakAfter, hasBorder, borderColor, borderWidth, spacerType)
        End Sub

        Public Overloads Sub AddImage(imageStream As IO.Stream, Optional backgroundColour As System.Drawing.Color = Nothing, Optional alignment As Constants.AlignmentH = Constants.AlignmentH.MiddleCenter, Optional logoScaleFactor As Decimal = 1, Optional width As Integer? = Nothing, Optional height As Integer? = Nothing, Optional ByRef leftPadding As Integer = 0, Optional hideSeparatorLine As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional hasBorder As Boolean = False, Optional borderColor As Color? = Nothing, Optional borderWidth As Double? = Nothing, Optional spacerType As SpacerType = SpacerType.None)
            ' Same delegation as the byte overload, but loads the Bitmap from the stream.
            AddImage(GetBitmap(imageStream:=imageStream), backgroundColour, alignment, logoScaleFactor, width, height, leftPadding, hideSeparatorLine, pageBreakBefore, pageBreakAfter, hasBorder, borderColor, borderWidth, spacerType)
        End Sub

        Public Overloads Sub AddImage(imagePath As String, Optional backgroundColour As System.Drawing.Color = Nothing, Optional alignment As Constants.AlignmentH = Constants.AlignmentH.MiddleCenter, Optional logoScaleFactor As Decimal = 1, Optional width As Integer? = Nothing, Optional height As Integer? = Nothing, Optional ByRef leftPadding As Integer = 0, Optional hideSeparatorLine As Boolean = False, Optional pageBreakBefore As Boolean = False, Optional pageBreakAfter As Boolean = False, Optional hasBorder As Boolean = False, Optional borderColor As Color? = Nothing, Optional borderWidth As Double? = Nothing, Optional spacerType As SpacerType = SpacerType.None)
            ' Loads the file at imagePath; a missing or invalid file surfaces as the wrapped
            ' exception from GetBitmap.
            AddImage(GetBitmap(imagePath:=imagePath), backgroundColour, alignment, logoScaleFactor, width, height, leftPadding, hideSeparatorLine, pageBreakBefore, pageBreakAfter, hasBorder, borderColor, borderWidth, spacerType)
        End Sub

        ' Add filter list sections
        Public Sub AddFilterListSection(ByRef caption As String, ByRef value As Integer?, Optional ByRef displayValue As String = Nothing, Optional ByRef isUnderline As Boolean = False)
            ' An Integer? with no value turns into an empty string, which the String overload then
            ' drops, so an unset filter shows no line.
            Me.AddFilterListSection(caption, (value.ToString()), displayValue, isUnderline)
        End Sub

        Public Sub AddFilterListSection(ByRef caption As String, ByRef value As DateTime?, Optional ByRef isUnderline As Boolean = False)
            ' Dates use the current culture's short date format ("d"); an unset date becomes
            ' Nothing and is dropped.
            Me.AddFilterListSection(caption, If(value.HasValue, value?.ToString("d"), Nothing), Nothing, isUnderline)
        End Sub

        Public Sub AddFilterListSection(ByRef caption As String, ByRef value As Boolean, Optional ByRef isUnderline As Boolean = False)
            ' True shows "Yes"; False becomes an empty string, so only true flags appear in the
            ' filter list.
            Me.AddFilterListSection(caption, If(value, "Yes", ""), Nothing, isUnderline)
        End Sub

        Public Sub AddFilterListSection(ByRef caption As String, ByRef value As String, Optional ByRef displayValue As String = Nothing, Optional ByRef isUnderline As Boolean = False)
            ' An empty value adds no line even when displayValue is given; displayValue only
            ' replaces the shown text of a non-empty value.
            If Not String.IsNullOrEmpty(value) Then
                ' A one-row, one-column table named FilterValue feeds the list section, holding
                ' either displayValue or value.
                Dim filterDisplayValue = New DataTable
                filterDisplayValue.Columns.Add("FilterValue")
                If displayValue IsNot Nothing Then
                    filterDisplayValue.Rows.Add(displayValue)
                Else
                    filterDisplayValue.Rows.Add(value)
                End If

                Dim s As New ListSection(_PageType, filterDisplayValue, Nothing, 20, False, False, 8, BorderType.None, BorderType.None, False)

                ' The column's item shows the caption with a colon appended as its label and binds
                ' to the FilterValue column; isUnderline is passed to two of its settings.
                s.NewColumn(140, Nothing, 0, 30, Nothing, Nothing, Nothing).AddItem(caption & ":", "FilterValue", Nothing, 8, Nothing, Nothing, 1, AlignmentH.MiddleLeft, AlignmentH.MiddleLeft, False, False, isUnderline, isUnderline, Nothing, Nothing, Nothing, Nothing, False, False, Nothing, Nothing)

                ' Not checked against _isDataSourceEmpty, so filters still print above the "no
                ' data" message.
                _filterListSections.Add(s)
            End If

        End Sub

#End Region

#Region " Friend Functions "

        Friend Function RenderAsReportDocument() As Telerik.Reporting.IReportDocument
            ' Builds a fresh BaseReport on each call.
            Return CreateBaseReport.Render
        End Function

        'Render as printer
        Friend Sub Print(printerSettings As System.Drawing.Printing.PrinterSettings)
            Dim ps As New Telerik.Reporting.Processing.ReportProcessor
            ' GetInstanceReportSource builds a new report each time, so printing reflects the
            ' sections present at this moment.
            ps.PrintReport(GetInstanceReportSource, printerSettings)
        End Sub

        Public Function GetInstanceReportSource() As Telerik.Reporting.InstanceReportSource
            ' Shared by Print and every export method; the rendered document is wrapped so the
            ' Telerik processor can consume it.
            Return New Telerik.Reporting.InstanceReportSource With {
                .ReportDocument = CreateBaseReport.Render
            }
        End Function

        ' Render as PDF
        Friend Function RenderAsPDF(Optional rotation As Integer? = Nothing) As Byte()
            Dim reportProcessor = New RalnoRoReportProcessor()
            reportProcessor.RenderReport("PDF", GetInstanceReportSource, Nothing)

            ' A failure captured by the processor is raised to the caller instead of returning
            ' missing bytes.
            If reportProcessor.ProcessorException IsNot Nothing Then Throw reportProcessor.ProcessorException

            Dim bytes As Byte() = reportProcessor.RenderingResult.DocumentBytes

            If rotation.HasValue Then
                ' Rotation is applied to the finished PDF bytes, not to the report layout.
                bytes = Me.RotatePdf(bytes, rotation)
            End If

            Return bytes
        End Function

        ' Render as DOCX
        Friend Function RenderAsDOCX() As Byte()
            Dim reportProcessor = New RalnoRoReportProcessor()
            ' Unlike PDF, which passes Nothing, DOCX and XLSX rendering pass an empty Hashtable as
            ' device info.
            reportProcessor.RenderReport("DOCX", GetInstanceReportSource, New Hashtable())

            If reportProcessor.ProcessorException IsNot Nothing Then Throw reportProcessor.ProcessorException

            Return reportProcessor.RenderingResult.DocumentBytes
        End Function

        ' Render as XLSX
        Friend Function RenderAsXLSX() As Byte()
            Dim reportProcessor = New RalnoRoReportProcessor()
            reportProcessor.RenderReport("XLSX", GetInstanceReportSource, New Hashtable())

            If reportProcessor.ProcessorException IsNot Nothing Then Throw reportProcessor.ProcessorException

            Return reportProcessor.RenderingResult.DocumentBytes
        End Function

#End Region

#Region " Private Functions "

        ''' <summary>
        ''' Exactly one source is expected; if several are given, imagePath wins over imageStream,
        ''' which wins over imageByte. Passing none throws before any load is tried.
        ''' </summary>
        Private Function GetBitmap(Optional imagePath As String = Nothing, Optional imageStream As IO.Stream = Nothing, Optional imageByte() As Byte = Nothing) As Bitmap
            If imagePath Is Nothing AndAlso imageStream Is Nothing AndAlso imageByte Is Nothing Then
                Throw New Exception("Image was not specified")
            End If

            Try
                If imagePath IsNot Nothing Then
                    Return New Bitmap(imagePath)
                ElseIf imageStream IsNot Nothing Then
                    Return New Bitmap(imageStream)
                ElseIf imageByte IsNot Nothing Then
                    ' The MemoryStream stays open because a GDI+ Bitmap created from a stream
                    ' needs that stream for the Bitmap's lifetime.
                    Return New Bitmap(New MemoryStream(imageByte))
                End If
            Catch ex As Exception
                ' Load failures are rewrapped with the source kind ("Stream", "Byte Array") or the
                ' path itself, keeping the cause as the inner exception.
                Throw New Exception(String.Format("The image ({0}) is not a valid image file", If(imageStream IsNot Nothing, "Stream", (If(imageByte IsNot Nothing, "Byte Array", imagePath)))), ex)
            End Try

            Return Nothing
        End Function

        Private Function CreateBaseReport() As BaseReport
            ' Create base report
            Dim baseReport As New BaseReport(_PageType, , _documentFileName)

            Dim report_All_Sections As New List(Of IReportSection)

            ' Add headers
            If _reportHeader IsNot Nothing Then
                ' Header and footer are rendered at page width and added straight to the base
                ' report, not into the stacked list below.
                baseReport.AddSection(_reportHeader.Render(_PageType.Width))
            End If

            ' Add footers
            If _reportFooter IsNot Nothing Then
                baseReport.AddSection(_reportFooter.Render(_PageType.Width))
            End If

            ' Filters go first, followed by a spacer after the last one
            For Each l As ListSection In _filterListSections
                ' Just directly add the sections
                report_All_Sections.Add(l)
                ' Adds one spacer after the last filter only; with no filters the loop does not
                ' run and no spacer is added.
                If (l Is _filterListSections.Last) Then
                    report_All_Sections.Add(New VerticalSpacerSection(_PageType))
                End If
            Next

            ' Add Report Sections
            ' save a index for header flag 
            Dim sectionIndex As Integer = 0
            ' ReportSection has not set the properties regarding header and footer
            ' so here we will configure the FlowSections
            For Each r As IReportSection In _reportSections
                ' Flow text sections are told the header and footer heights here because the
                ' sections do not know them themselves.
                If TypeOf (r) Is FlowTextSection Then
                    '[FLOWTEXTSECTION]

                    ' Set the height of header in the flow section
                    If _reportHeader IsNot Nothing AndAlso _reportHeader.IsFirstPageOnly AndAlso sectionIndex = 0 Then
                        ' sectionIndex counts only body sections, so the first body section still
                        ' has index 0 when filter lines come before it. Example: with a
                        ' first-page-only header, a flow section at index 2 gets HeaderHeight 0.
                        CType(r, FlowTextSection).HeaderHeight = _reportHeader.HeaderHeight
                        CType(r, FlowTextSection).IsHeaderFirstPageOnly = True
                    ElseIf _reportHeader IsNot Nothing AndAlso Not _reportHeader.IsFirstPageOnly Then
                        CType(r, FlowTextSection).HeaderHeight = _reportHeader.HeaderHeight
                        CType(r, FlowTextSection).IsHeaderFirstPageOnly = False
                    Else
                        CType(r, FlowTextSection).HeaderHeight = 0
                        CType(r, FlowTextSection).IsHeaderFirstPageOnly = False
                    End If

                    If _reportFooter IsNot Nothing Then
                        CType(r, FlowTextSection).FooterHeight = _reportFooter.Height
                    Else
                        CType(r, FlowTextSection).FooterHeight = 0
                    End If
                    '[FLOWTEXTSECTION]
                End If
                ' Incremented for every body section, not just flow sections.
                sectionIndex += 1

                report_All_Sections.Add(r)
            Next

            ' create the DetailSection to hold all controls
            Dim detailSection As New Telerik.Reporting.DetailSection()
            ' assume the Sections getting added is already in the correct order
            Dim locationOfSectionInPixel As Integer = 0

            ' Each rendered item gets a 1×1 pixel size and a Y position one pixel below the
            ' previous one (the third item sits at pixel 2), so the list order decides the
            ' vertical order.
            For Each eachSection As IReportSection In report_All_Sections
                ' add report items into detail section here
                Dim resultRenderSubReport = eachSection.Render
                ' here the size and location property will consumed into this wrapping report
                resultRenderSubReport.Size = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(1), Telerik.Reporting.Drawing.Unit.Pixel(1))

                resultRenderSubReport.Location = New Telerik.Reporting.Drawing.PointU(Telerik.Reporting.Drawing.Unit.Pixel(0), Telerik.Reporting.Drawing.Unit.Pixel(locationOfSectionInPixel))
                locationOfSectionInPixel += 1

                ' if the spacer is the last item then don't add it
                If (eachSection Is report_All_Sections.Last) And (eachSection.GetType Is GetType(VerticalSpacerSection)) Then
                    ' A trailing spacer is skipped so the report does not end with blank space; it
                    ' has already been rendered above, but its item is never added.
                    Exit For
                End If
                detailSection.Items.Add(resultRenderSubReport)
            Next

            ' The detail section is added after the header and footer sections.
            baseReport.AddSection(detailSection)

            Return baseReport
        End Function

        ''' <summary>
        ''' The PDF goes through two temporary files: the input is written to disk, and iText reads
        ''' it and writes a rotated copy to the second path.
        ''' </summary>
        Private Function RotatePdf(inputData As Byte(), Optional rotation As Integer? = 90) As Byte()
            Dim inputFullPath = Path.Combine(Path.GetTempPath(), $"{Guid.NewGuid()}.pdf")
            Dim outputFullPath = Path.Combine(Path.GetTempPath(), $"{Guid.NewGuid()}.pdf")
            Dim reader As PdfReader
            Dim writer As PdfWriter
            Dim pdfDoc As PdfDocument

            ' write tempfile
            File.WriteAllBytes(inputFullPath, inputData)

            ' init itext pdf documents
            reader = New PdfReader(inputFullPath)
            writer = New PdfWriter(outputFullPath)
            ' Reader plus writer opens the document for modification; the output file is complete
            ' only after Close, which is why the bytes are read after it.
            pdfDoc = New PdfDocument(reader, writer)

            Dim pdfPage As PdfPage
            Dim existingRotation As Integer

            ' iText numbers pages from 1, so the loop runs from 1 to the page count inclusive.
            For i As Integer = 1 To pdfDoc.GetNumberOfPages
                pdfPage = pdfDoc.GetPage(i)
                existingRotation = pdfPage.GetRotation

                If existingRotation = 0 Then
                    pdfPage.SetRotation(rotation.Value)
                Else
                    ' The new rotation is added to the existing one modulo 360. Example: existing
                    ' 270 plus 180 gives 450 Mod 360 = 90. A page with rotation 0 takes the given
                    ' value as is.
                    pdfPage.SetRotation(((existingRotation + rotation) Mod 360).Value)
                End If
            Next

            ' close the pdf document
            pdfDoc.Close()

            ' get byte array
            Dim bytes As Byte() = Me.FileToByteArray(outputFullPath)

            ' remove tempfiles
            File.Delete(inputFullPath)
            ' Both temporary files are removed after the output bytes are read into memory.
            File.Delete(outputFullPath)

            Return bytes
        End Function

        ''' <summary>
        ''' Reads the whole file into memory; CInt overflows for files longer than Integer.MaxValue
        ''' bytes.
        ''' </summary>
        Public Function FileToByteArray(fileFullName As String) As Byte()
            Dim filebuffer As Byte() = Nothing

            Using fileStream As New System.IO.FileStream(fileFullName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Dim binaryReader As New System.IO.BinaryReader(fileStream)
                Dim size As Long = New System.IO.FileInfo(fileFullName).Length
                filebuffer = binaryReader.ReadBytes(CInt(size))
            End Using

            Return filebuffer
        End Function

#End Region

    End Class

End Namespace
