' Prints one or more reports, asking for a printer once when no settings are given. At 96 DPI each
' report prints directly through ReportHelper. At any other scaling each report is saved to a
' temporary PDF, sent to the chosen printer through Ghostscript's 64-bit console program, and the
' file is then deleted. A failing report is logged and reported, and the loop goes on to the next
' one.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.WinForms.Helpers

Public Class PrintHelper

    Public Shared Sub PrintReport(report As IReport, Optional printerSettings As Drawing.Printing.PrinterSettings = Nothing)
        ' A single report is printed as a one-item list.
        PrintReportList(New List(Of IReport) From {report}, printerSettings)
    End Sub

    Public Shared Sub PrintReportList(reportList As List(Of IReport), Optional printerSettings As Drawing.Printing.PrinterSettings = Nothing)
        If printerSettings Is Nothing Then
            Dim printerDialog As New PrintDialog With {.AllowSomePages = True,
                                                       .AllowCurrentPage = False,
                                                       .UseEXDialog = True}
            ' Cancelling leaves printerSettings as Nothing, and then nothing is printed.
            If printerDialog.ShowDialog() = DialogResult.OK Then _
                printerSettings = printerDialog.PrinterSettings
            printerDialog.Dispose()
        End If

        If Not printerSettings Is Nothing Then
            For Each report As IReport In reportList
                Try
                    Dim reportToPrint As New ReportHelper(report)

                    ' The DPI check runs again for each report.
                    If DPIHelper.IsDefaultDPI Then
                        reportToPrint.Print(printerSettings)
                    Else
                        ' A GUID name keeps prints from overwriting each other's file; GetTempPath
                        ' already ends with a separator.
                        Dim tempPDF As String = $"{System.IO.Path.GetTempPath}{Guid.NewGuid}.pdf"
                        Dim ghostPath As String = GetGhostScriptLocation()
                        If ghostPath Is Nothing Then
                            MessageBoxHelper.ShowOK("GhostScript must be installed to allow report printing. Please download from https://www.ghostscript.com/", False)
                            ' A missing Ghostscript stops the whole list, not only this report.
                            Exit Sub
                        End If
                        If reportToPrint.SaveAsPDF(Nothing, tempPDF, Nothing) Then
                            Dim pageAttributes As String = ""
                            ' When the page type has a print width, the output page is fixed to
                            ' that size in points and the PDF page is scaled to fit it.
                            If reportToPrint.PageType.PrintWidth IsNot Nothing Then _
                                pageAttributes &= $"-dDEVICEWIDTHPOINTS={reportToPrint.PageType.PrintWidth} -dDEVICEHEIGHTPOINTS={reportToPrint.PageType.PrintHeight} -dFIXEDMEDIA -dPDFFitPage"
                            ' Quotes are stripped because the name sits inside a quoted argument;
                            ' a Nothing name becomes empty.
                            Dim safePrinterName As String = If(printerSettings.PrinterName, "").Replace("""", "")
                            ' The mswinpr2 device with %printer% sends pages to the named Windows
                            ' printer, and -dBATCH -dNOPAUSE let Ghostscript exit without
                            ' prompting.
                            Dim startInfo As New System.Diagnostics.ProcessStartInfo With {.FileName = $"{ghostPath}\gswin64c.exe",
                                                                                           .Arguments = $"-sDEVICE=mswinpr2 -dBATCH -dNOPAUSE {pageAttributes} -sOutputFile=""%printer%{safePrinterName}"" ""{tempPDF}""",
                                                                                           .UseShellExecute = False,
                                                                                           .RedirectStandardInput = True,
                                                                                           .RedirectStandardOutput = False,
                                                                                           .CreateNoWindow = True}
                            Using ghostProcess As Process = Process.Start(startInfo)
                                ' Waiting for exit keeps the PDF from being deleted while
                                ' Ghostscript still reads it.
                                ghostProcess.WaitForExit()
                            End Using
                        End If
                        If System.IO.File.Exists(tempPDF) _
                            Then _
                            System.IO.File.Delete(tempPDF)
                    End If
                Catch ex As Exception
                    Dim ErrorMessage As String = $"An error occurred while printing '{report.DocumentFileName}'. Please try again."
                    Base.App.MainForm.LogHandledWindowsException("PrintHelper.PrintReportList", ErrorMessage, Nothing, ex)
                    MessageBoxHelper.ShowOK(ErrorMessage, False)
                End Try
            Next
        End If

    End Sub

    ''' <summary>
    ''' Reads the first subkey under HKLM Software\GPL Ghostscript and returns the first
    ''' semicolon-separated entry of its GS_LIB value. The caller looks for gswin64c.exe in that
    ''' directory. Returns Nothing when the key or its subkeys are absent.
    ''' </summary>
    Private Shared Function GetGhostScriptLocation() As String
        'find registered location for GS
        Dim registryKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\GPL Ghostscript")

        'if not found default to nothing, will prompt user about GS install if got this far
        If registryKey Is Nothing OrElse registryKey.GetSubKeyNames.Length = 0 Then
            registryKey?.Dispose()
            Return Nothing
        End If

        ' With several versions installed, whichever subkey name GetSubKeyNames lists first is
        ' used.
        Dim versionKey As String = registryKey.GetSubKeyNames(0)
        registryKey.Dispose()
        registryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey($"Software\GPL Ghostscript\{versionKey}")
        Using registryKey
            Return registryKey.GetValue("GS_LIB").ToString.Split(";"c)(0)
        End Using
    End Function

End Class
