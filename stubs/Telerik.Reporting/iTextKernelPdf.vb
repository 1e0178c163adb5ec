' Stand-in for iText's iText.Kernel.Pdf (itext7 is not served): the page-rotation members that
' RalnoRoReport.RotatePdf uses, done with PDFsharp. A document opened from a reader and a writer
' is written to the writer's file when it is closed.
Imports PdfSharp.Pdf.IO

Namespace iText.Kernel.Pdf

    Public Class PdfReader
        Friend ReadOnly Property FileName As String
        Public Sub New(fileName As String)
            _FileName = fileName
        End Sub
    End Class

    Public Class PdfWriter
        Friend ReadOnly Property FileName As String
        Public Sub New(fileName As String)
            _FileName = fileName
        End Sub
    End Class

    Public Class PdfPage
        Private ReadOnly _page As PdfSharp.Pdf.PdfPage
        Friend Sub New(page As PdfSharp.Pdf.PdfPage)
            _page = page
        End Sub

        Public Function GetRotation() As Integer
            Return _page.Rotate
        End Function

        Public Function SetRotation(degAngle As Integer) As PdfPage
            _page.Rotate = degAngle
            Return Me
        End Function
    End Class

    Public Class PdfDocument
        Private ReadOnly _document As PdfSharp.Pdf.PdfDocument
        Private ReadOnly _writer As PdfWriter

        Public Sub New(reader As PdfReader, writer As PdfWriter)
            _document = PdfSharp.Pdf.IO.PdfReader.Open(reader.FileName, PdfDocumentOpenMode.Modify)
            _writer = writer
        End Sub

        Public Function GetNumberOfPages() As Integer
            Return _document.PageCount
        End Function

        ''' <summary>Pages are numbered from 1.</summary>
        Public Function GetPage(pageNum As Integer) As PdfPage
            Return New PdfPage(_document.Pages(pageNum - 1))
        End Function

        Public Sub Close()
            _document.Save(_writer.FileName)
            _document.Dispose()
        End Sub
    End Class

End Namespace
