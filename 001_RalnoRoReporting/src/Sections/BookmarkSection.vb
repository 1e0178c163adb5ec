' Renders a bookmark as a subreport with no visible content: a zero-height, transparent detail
' section holding one text box whose document map text is the bookmark. The constructor creates
' the page-typed report, and each Render call adds another such section to it before converting
' it.
Imports System.Drawing
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing

Namespace Sections

    Class BookmarkSection
        Implements IReportSection

        Private ReadOnly _report As BaseReport
        Private ReadOnly _bookmarkText As String
        Private ReadOnly _internalReportHelper As New InternalReportHelper

        Friend Sub New(bookmarkText As String, pageType As Models.PageType)
            _bookmarkText = bookmarkText
            _report = New BaseReport(pageType, Nothing, "Report")
        End Sub

        Friend Function Render() As Telerik.Reporting.SubReport Implements IReportSection.Render

            ' Zero height and a transparent background keep the bookmark from taking up visible
            ' space.
            Dim section = New DetailSection With {
                    .Height = Unit.Pixel(0)
                }
            section.Style.BackgroundColor = Color.Transparent
            Dim textbox = _internalReportHelper.CreateTextBox(" ", 1, New PresentationItem, Nothing, Nothing, 0, False, 0, False, 1, False, False, False, False, False, False, False, False)
            ' Telerik lists items with DocumentMapText in the document map, which is what makes
            ' this text box act as a bookmark.
            textbox.DocumentMapText = _bookmarkText
            section.Items.Add(textbox)
            _report.AddSection(section)

            Return _report.RenderToSubReport(False)
        End Function

    End Class

End Namespace
