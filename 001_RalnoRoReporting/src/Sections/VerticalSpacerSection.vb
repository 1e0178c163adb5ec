' Emits an empty, transparent detail section of a set height as a sub-report to push later content
' down, and can force a page break after it.
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering

Namespace Sections
    Friend Class VerticalSpacerSection
        Implements IReportSection

        Private ReadOnly _report As BaseReport
        ''' <summary>
        ''' The initializer's 0 is always replaced in the constructor, either by the caller's height
        ''' or by 20.
        ''' </summary>
        Private ReadOnly _height As Integer = 0
        Private ReadOnly _pageBreak As Boolean

        Friend Sub New(ByVal pageType As PageType, Optional ByVal height As Integer? = Nothing, Optional ByVal pageBreak As Boolean = False)
            _report = New BaseReport(pageType)

            If height.HasValue Then
                _height = height.Value
            Else
                _height = 20
            End If
            _pageBreak = pageBreak
        End Sub

        Friend Function Render() As Telerik.Reporting.SubReport Implements IReportSection.Render
            Dim section = New Telerik.Reporting.DetailSection With {
                .Height = Telerik.Reporting.Drawing.Unit.Pixel(_height)
            }
            section.Style.BackgroundColor = Drawing.Color.Transparent

            ' When pageBreak is set, whatever follows the spacer starts on a new page.
            If (_pageBreak) Then
                section.PageBreak = Telerik.Reporting.PageBreak.After
            End If

            ' No items are added, so only the height and the page break have any effect.
            _report.AddSection(section)

            Return _report.RenderToSubReport()
        End Function
    End Class

End Namespace
