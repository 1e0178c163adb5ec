' Wraps an IReport so callers can render, print, export or open it. Each render, print, save and
' open call first goes through GetRalnoRoReport, which calls GenerateReport again, records the
' page type, gives the report a cleaned document name and copies any report error into
' ErrorMessage. SaveAsFile renders bytes for the chosen export type, picks a target path, removes
' any file already there, writes the bytes and can then start the desktop opener. Failures while
' writing or opening come back as False with text in ErrorMessage. An exception during rendering
' or path building passes to the caller. Hourglass callbacks bracket both phases.
Imports System.Drawing.Printing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models

Namespace Helpers
    Public Class ReportHelper

        ''' <summary>
        ''' Source that GenerateReport is called on for every render, print or save, and that
        ''' supplies DocumentFileName.
        ''' </summary>
        Private ReadOnly _report As IReport
        Private _pageType As PageType
        ''' <summary>
        ''' Chooses the renderer and extension in SaveAsFile: Excel gives .xlsx, PDF gives .pdf and
        ''' Word gives .docx.
        ''' </summary>
        Public Enum ExportFileType
            Excel = 1
            PDF = 2
            Word = 3
        End Enum

        ''' <summary>
        ''' Set by SafeDocumentName, GetRalnoRoReport and SaveAsFile, and none of them clears it, so
        ''' a message from an earlier call stays until another one overwrites it.
        ''' </summary>
        Public Property ErrorMessage As String

        ''' <summary>
        ''' Keeps its default until a render, print or save has called GetRalnoRoReport.
        ''' </summary>
        Public ReadOnly Property PageType As PageType
            Get
                Return _pageType
            End Get
        End Property

        Public Sub New(ByVal report As IReport)
            Me._report = report
        End Sub

        ''' <summary>
        ''' Like the other render and print methods, this calls GenerateReport again on each call,
        ''' which refreshes PageType and possibly ErrorMessage first.
        ''' </summary>
        Public Function RenderAsReportDocument() As Telerik.Reporting.IReportDocument
            Return GetRalnoRoReport.RenderAsReportDocument
        End Function

        Public Sub Print(ByVal printerSettings As PrinterSettings)
            GetRalnoRoReport.Print(printerSettings)
        End Sub

        ''' <summary>
        ''' The rotation is passed through unchanged; Nothing leaves the choice to the report's
        ''' renderer.
        ''' </summary>
        Public Function RenderAsPDF(Optional rotation As Integer? = Nothing) As Byte()
            Return GetRalnoRoReport.RenderAsPDF(rotation)
        End Function

        Public Function RenderAsDOCX() As Byte()
            Return GetRalnoRoReport.RenderAsDOCX
        End Function

        Public Function RenderAsXLSX() As Byte()
            Return GetRalnoRoReport.RenderAsXLSX
        End Function

        ''' <summary>
        ''' SaveAsFile takes fileFullName before fileFolder, so the arguments are swapped here on
        ''' purpose; when both are given, fileFolder wins and fileFullName is ignored.
        ''' </summary>
        Public Function SaveAsExcel(Optional fileFolder As String = Nothing, Optional fileFullName As String = Nothing) As Boolean
            Return SaveAsFile(ExportFileType.Excel, fileFullName, fileFolder)
        End Function

        Public Function SaveAsPDF(Optional fileFolder As String = Nothing, Optional fileFullName As String = Nothing, Optional rotation As Integer? = Nothing) As Boolean
            Return SaveAsFile(ExportFileType.PDF, fileFullName, fileFolder, rotation:=rotation)
        End Function

        ''' <summary>
        ''' The Open variants write the file exactly as the Save ones do, then ask the desktop
        ''' opener to show it.
        ''' </summary>
        Public Function OpenAsExcel(Optional fileFolder As String = Nothing, Optional fileFullName As String = Nothing) As Boolean
            Return SaveAsFile(ExportFileType.Excel, fileFullName, fileFolder, True)
        End Function

        Public Function OpenAsPDF(Optional fileFolder As String = Nothing, Optional fileFullName As String = Nothing) As Boolean
            Return SaveAsFile(ExportFileType.PDF, fileFullName, fileFolder, True)
        End Function

        Public Function OpenAsWord(Optional fileFolder As String = Nothing, Optional fileFullName As String = Nothing) As Boolean
            Return SaveAsFile(ExportFileType.Word, fileFullName, fileFolder, True)
        End Function

        ''' <summary>
        ''' Example: a name of "Q1/Q2 'Sales'  Report" with extension "pdf" loses the slash, then
        ''' the quotes, then the double space, giving "Q1Q2 Sales Report.pdf".
        ''' </summary>
        Public Function SafeDocumentName(Optional fileExtension As String = Nothing) As String
            Dim documentName As String = _report.DocumentFileName
            If documentName Is Nothing Then
                _ErrorMessage = "Document File Name has not been set for this Report"
                ' The fallback keeps the cleanup and rendering going, while the message stays in
                ' ErrorMessage.
                documentName = "report"
            End If

            'Clean up any bad file chars
            For Each invalidChar As Char In System.IO.Path.GetInvalidFileNameChars()
                documentName = documentName.Replace(invalidChar, "")
            Next

            'Clean up any sequence of single quotes that may invalidate the the path statement
            If documentName.Contains("'") Then
                documentName = documentName.Replace("'", "")
            End If

            'clean up any double spaces
            Do While documentName.Contains("  ")
                documentName = documentName.Replace("  ", Space(1))
            Loop

            'append the extension if necessary
            If fileExtension IsNot Nothing Then
                documentName &= String.Format(".{0}", fileExtension)
            End If

            Return documentName

        End Function

        Private Function GetRalnoRoReport() As Rendering.RalnoRoReport
            Dim report = _report.GenerateReport
            _pageType = report.PageType
            ' Overwrites the generated report's own name with the cleaned name from _report, which
            ' has no extension.
            report.DocumentFileName = SafeDocumentName()

            ' Only a non-null report message replaces ErrorMessage; otherwise any earlier text is
            ' kept.
            If report.ErrorMessage IsNot Nothing Then
                _ErrorMessage = report.ErrorMessage
            End If

            Return report
        End Function

        Private Function SaveAsFile(ByVal fileType As ExportFileType, Optional fileFullName As String = Nothing, Optional fileFolder As String = Nothing,
                                     Optional ByVal openFile As Boolean = False, Optional rotation As Integer? = Nothing) As Boolean

            ' Declared outside the first Try so the second Try can still use them after the first
            ' Finally has run.
            Dim byteArray As Byte()
            Dim fileExtension As String

            Try
                ' Invoked through ?. so nothing happens when no callback is assigned.
                REPORTSV.ShowHourGlass?.Invoke() 'RalnoRoOnly

                ' Built from _report before generation; this is the same text GetRalnoRoReport
                ' gives the report.
                Dim documentName As String = SafeDocumentName()
                Dim report = GetRalnoRoReport()

                If fileType = ExportFileType.Excel Then
                    byteArray = report.RenderAsXLSX
                    fileExtension = ".xlsx"

                ElseIf fileType = ExportFileType.PDF Then
                    byteArray = report.RenderAsPDF(rotation)
                    fileExtension = ".pdf"

                ElseIf fileType = ExportFileType.Word Then
                    byteArray = report.RenderAsDOCX()
                    fileExtension = ".docx"

                Else
                    ' Reached only for an ExportFileType value outside 1 to 3; the Finally still
                    ' hides the hourglass.
                    ErrorMessage = "Unknown File Type"
                    Return False
                End If

                If fileFolder IsNot Nothing Then
                    ' Example: folder "out", name "Sales" and Excel give Path.Combine("out",
                    ' "Sales.xlsx").
                    fileFullName = IO.Path.Combine(fileFolder, documentName & fileExtension)
                Else
                    If fileFullName Is Nothing Then
                        ' GetTempPath ends with a directory separator, so plain concatenation puts
                        ' the file inside the temp folder.
                        fileFullName = IO.Path.GetTempPath & documentName & fileExtension
                    Else
                        'If the user entered his own temp file path, validate that
                        For Each invalidChar As Char In IO.Path.GetInvalidPathChars()
                            ' A caller's own path only has invalid path characters removed; it is
                            ' not otherwise checked.
                            fileFullName = fileFullName.Replace(invalidChar, "")
                        Next
                    End If
                End If

            Finally
                ' Runs whether rendering succeeded or threw; the hourglass is shown again for the
                ' writing phase.
                REPORTSV.HideHourGlass?.Invoke() 'RalnoRoOnly
            End Try

            Try
                REPORTSV.ShowHourGlass?.Invoke() 'RalnoRoOnly
                If IO.File.Exists(fileFullName) Then
                    Try
                        ' Deleting first means a file locked by another program fails here, and
                        ' any delete failure is reported as the report being open.
                        IO.File.Delete(fileFullName)
                    Catch ex2 As Exception
                        ErrorMessage = "This Report is already open"
                        Return False
                    End Try
                End If

                Try
                    IO.File.WriteAllBytes(fileFullName, byteArray)

                    ' The opener starts only after a successful write; a failure to start is
                    ' reported as a file-creation error.
                    If openFile = True Then
                        Using oProc As New Process
                        ' UseShellExecute defaults to False on .NET Core, where a document path
                        ' will not open in its associated program without it. The desktop's
                        ' opener takes the path (Mono's shell-execute runs only programs).
                        oProc.StartInfo = New ProcessStartInfo("explorer.exe", Chr(34) & fileFullName & Chr(34)) With {
                            .UseShellExecute = True
                        }
                        oProc.Start()
                        End Using
                    End If
                Catch ex1 As Exception
                    ' Produces text such as "An error occurred while creating the Report file: "
                    ' followed by the exception message.
                    ErrorMessage = String.Format("{0} creating the Report file: {1}", "An error occurred while", ex1.Message)
                    Return False
                End Try

                Return True

            Catch ex As Exception
                ' Catches anything thrown in this second phase outside the inner handlers, such as
                ' the hourglass callback.
                ErrorMessage = String.Format("{0} generating the Report: {1}", "An error occurred while", ex.Message)
                Return False

            Finally
                REPORTSV.HideHourGlass?.Invoke() 'RalnoRoOnly
            End Try

        End Function

    End Class

End Namespace
