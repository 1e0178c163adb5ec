' Stand-in for Telerik Reporting (not to be had here): the report processor. It lays the report
' out (Layout.vb) and renders it as PDF, DOCX or XLSX, or prints it; errors are raised through the
' Error event and rethrown.
Imports System.Drawing.Printing

Namespace Telerik.Reporting.Processing

    Public Class RenderingResult
        Public ReadOnly Property DocumentBytes As Byte()
        Public ReadOnly Property MimeType As String
        Public ReadOnly Property Extension As String
        Public ReadOnly Property DocumentName As String

        Friend Sub New(bytes As Byte(), mimeType As String, extension As String, documentName As String)
            _DocumentBytes = bytes
            _MimeType = mimeType
            _Extension = extension
            _DocumentName = documentName
        End Sub
    End Class

    Public Class ErrorEventArgs
        Inherits EventArgs
        Public ReadOnly Property Exception As Exception
        Public Sub New(exception As Exception)
            _Exception = exception
        End Sub
    End Class

    Public Delegate Sub ErrorEventHandler(sender As Object, eventArgs As ErrorEventArgs)

    Public Class ReportProcessor
        Public Event [Error] As ErrorEventHandler

        Friend Shared Function ReportOf(reportSource As ReportSource) As Report
            Dim report = TryCast(TryCast(reportSource, InstanceReportSource)?.ReportDocument, Report)
            If report Is Nothing Then Throw New ArgumentException("The report source holds no report.", NameOf(reportSource))
            Return report
        End Function

        Friend Shared Function LayOut(report As Report, output As PdfOutput, Optional continuous As Boolean = False) As List(Of LaidOutPage)
            Return New ReportLayout(output).LayOut(report, continuous)
        End Function

        ''' <summary>Renders to "PDF", "DOCX" or "XLSX"; deviceInfo is not used.</summary>
        Public Function RenderReport(format As String, reportSource As ReportSource, deviceInfo As Hashtable) As RenderingResult
            Try
                Dim report = ReportOf(reportSource)
                Dim pdf As New PdfOutput
                ' Excel is one sheet: the report laid out as one page as long as its content.
                Dim pages = LayOut(report, pdf, String.Equals(format, "XLSX", StringComparison.OrdinalIgnoreCase))
                Select Case format?.ToUpperInvariant()
                    Case "PDF"
                        Return New RenderingResult(pdf.Write(pages, report.DocumentName), "application/pdf", "pdf", report.DocumentName)
                    Case "DOCX"
                        Return New RenderingResult(OfficeOutput.WriteDocx(pages), "application/vnd.openxmlformats-officedocument.wordprocessingml.document", "docx", report.DocumentName)
                    Case "XLSX"
                        Return New RenderingResult(OfficeOutput.WriteXlsx(pages), "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet", "xlsx", report.DocumentName)
                    ' Only PDF, DOCX and XLSX are handled here; any other name, including formats
                    ' that Telerik Reporting renders such as CSV or RTF, raises the Error event
                    ' and produces an empty result.
                    Case Else
                        Throw New NotSupportedException("Rendering format not supported: " & format)
                End Select
            Catch ex As Exception
                RaiseEvent [Error](Me, New ErrorEventArgs(ex))
                ' The failed result has every property null and carries no error list, unlike
                ' Telerik Reporting's RenderingResult, which also reports the errors through
                ' HasErrors and Errors.
                Return New RenderingResult(Nothing, Nothing, Nothing, Nothing)
            End Try
        End Function

        Public Sub PrintReport(reportSource As ReportSource, printerSettings As PrinterSettings)
            Dim report = ReportOf(reportSource)
            Dim pages = LayOut(report, New PdfOutput)
            Dim index = 0
            Using doc As New PrintDocument
                If printerSettings IsNot Nothing Then doc.PrinterSettings = printerSettings
                doc.DocumentName = If(report.DocumentName, "Report")
                ' The report's own paper (a label's, or one as long as a continuous-paper report).
                doc.DefaultPageSettings.PaperSize = New PaperSize("Report", CInt(pages(0).Width * 100 / 72), CInt(pages(0).Height * 100 / 72))
                doc.DefaultPageSettings.Margins = New Margins(0, 0, 0, 0)
                AddHandler doc.PrintPage, Sub(sender, e)
                                              e.Graphics.PageUnit = System.Drawing.GraphicsUnit.Point
                                              GdiOutput.Draw(e.Graphics, pages(index), 1.0F)
                                              index += 1
                                              e.HasMorePages = index < pages.Count
                                          End Sub
                doc.Print()
            End Using
        End Sub
    End Class

End Namespace
