' Produces a 20-pixel transparent row as a sub-report, whose only visible mark is a black top
' border spanning the page width. A single-space HTML text box anchored left and right fills the
' row. The border goes on the detail section through the helper, with HorizontalLines paired with
' BorderType.Top.
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports System.Drawing

Namespace Sections
    Friend Class VerticalLineSection
        Implements IReportSection

        Private ReadOnly _report As BaseReport
        Private ReadOnly _reportHelper As New InternalReportHelper()
        Private ReadOnly _pageBreak As Boolean

        Friend Sub New(ByVal pageType As PageType, Optional ByVal pageBreak As Boolean = False)
            _pageBreak = pageBreak
            _report = New BaseReport(pageType)
        End Sub

        Friend Function Render() As Telerik.Reporting.SubReport Implements IReportSection.Render
            Dim section = New Telerik.Reporting.DetailSection With {
                .Height = Telerik.Reporting.Drawing.Unit.Pixel(20)
            }
            section.Style.BackgroundColor = Color.Transparent

            ' Only a break after the line is supported.
            If (_pageBreak) Then
                section.PageBreak = Telerik.Reporting.PageBreak.After
            End If

            ' Omitted arguments take the helper's defaults, and the text box is as wide as the
            ' page content.
            Dim text As Telerik.Reporting.HtmlTextBox = _reportHelper.CreateHTMLTextBox(" ", _report.Width, , , , , 20, Telerik.Reporting.AnchoringStyles.Left Or Telerik.Reporting.AnchoringStyles.Right)
            _reportHelper.SetBorders(section.Style, Constants.AbstractBorderType.HorizontalLines, New List(Of Constants.AbstractBorderType) From {Constants.AbstractBorderType.HorizontalLines}, New List(Of Constants.BorderType) From {Constants.BorderType.Top}, Color.Black)
            section.Items.Add(text)
            _report.AddSection(section)

            Return _report.RenderToSubReport()
        End Function
    End Class

End Namespace
