' Builds a single-row text block as a sub-report: one detail section that holds either an HTML
' text box or a plain text box, with optional borders and page breaks. The constructor only stores
' settings and creates a BaseReport for the page type. Render assembles the section, adds it to
' that report and returns it through RenderToSubReport. Text and presentation come from the
' TextItem, while padding and height come from the caller.
Imports RalnoRo.Reporting.Constants
Imports RalnoRo.Reporting.Helpers
Imports RalnoRo.Reporting.Interfaces
Imports RalnoRo.Reporting.Models
Imports RalnoRo.Reporting.Rendering
Imports System.Drawing

Namespace Sections
    Friend Class TextSection
        Implements IReportSection

        Private ReadOnly _report As BaseReport
        Private ReadOnly _textItem As TextItem
        ''' <summary>
        ''' Row height in pixels, which is 20 when the caller passes none.
        ''' </summary>
        Private ReadOnly _height As Integer
        Private ReadOnly _internalReportHelper As New InternalReportHelper()
        Private ReadOnly _borders As AbstractBorderType
        Private ReadOnly _borderColour As Color?
        Private ReadOnly _isHtml As Boolean
        ''' <summary>
        ''' Always True, so the text box may grow beyond _height for long text.
        ''' </summary>
        Private ReadOnly _canGrow As Boolean = True
        Private ReadOnly _pageBreakBefore As Boolean
        Private ReadOnly _pageBreakAfter As Boolean
        ''' <summary>
        ''' This field is nullable but is always filled from the required constructor argument, so
        ''' Render reads .Value without a check.
        ''' </summary>
        Private ReadOnly _leftPadding As Integer?

        Friend Sub New(ByVal pageType As PageType, ByVal textItem As TextItem, ByVal leftPadding As Integer, Optional ByVal height As Integer? = Nothing,
            Optional ByVal borders As AbstractBorderType = AbstractBorderType.None, Optional ByVal borderColour As Color? = Nothing, Optional ByVal isHtml As Boolean = False,
            Optional ByVal pageBreakBefore As Boolean = False, Optional ByVal pageBreakAfter As Boolean = False)

            If height.HasValue Then
                _height = height.Value
            Else
                _height = 20
            End If

            _report = New BaseReport(pageType)
            _textItem = textItem
            _borders = borders
            If borderColour.HasValue Then
                _borderColour = borderColour
            End If

            _isHtml = isHtml
            _pageBreakBefore = pageBreakBefore
            _pageBreakAfter = pageBreakAfter
            _leftPadding = leftPadding
        End Sub

        Friend Function Render() As Telerik.Reporting.SubReport Implements IReportSection.Render
            ' The width handed to the text box is contentWidth + linePadding, so the 2 pixels
            ' taken off for borders are added back. For example, a 700-pixel page with padding 10
            ' gives 688 + 2 = 690 with borders and 690 + 0 without.
            Dim contentWidth As Integer = _report.Width - _leftPadding.Value
            Dim linePadding = 0

            If ((_borders = AbstractBorderType.All) Or (_borders = AbstractBorderType.HorizontalLines) Or (_borders = AbstractBorderType.Outer) Or (_borders = AbstractBorderType.OuterAndHorizontal)) Then
                contentWidth -= 2
                linePadding += 2
            End If

            Dim section = New Telerik.Reporting.DetailSection With {
                .Height = Telerik.Reporting.Drawing.Unit.Pixel(_height)
            }

            ' The border style goes on the whole section, not on the text box; _borderColour is
            ' Nothing when the caller gave no colour.
            _internalReportHelper.SetBorders(section.Style, _borders, New List(Of AbstractBorderType) From {AbstractBorderType.All, AbstractBorderType.Outer}, New List(Of BorderType) From {BorderType.All}, _borderColour)

            If (_isHtml) Then
                ' CreateHTMLTextBox escapes the text and turns its CRLF pairs into <br>.
                Dim htmlText As Telerik.Reporting.HtmlTextBox = _internalReportHelper.CreateHTMLTextBox(_textItem.Text, contentWidth + linePadding, _textItem.Presentation, Nothing, _leftPadding, Nothing, _height)
                htmlText.CanGrow = _canGrow
                section.Items.Add(htmlText)
            Else
                Dim text As Telerik.Reporting.TextBox = _internalReportHelper.CreateTextBox(_textItem.Text, contentWidth + linePadding,
                                                                                            _textItem.Presentation, Nothing, Nothing, _leftPadding, Nothing, Nothing, Nothing, _height)
                text.CanGrow = _canGrow
                section.Items.Add(text)
            End If

            ' PageBreak is a flag enum, so the two breaks are combined with Or.
            If (_pageBreakBefore AndAlso _pageBreakAfter) Then
                section.PageBreak = Telerik.Reporting.PageBreak.Before Or Telerik.Reporting.PageBreak.After
            ElseIf (_pageBreakBefore) Then
                section.PageBreak = Telerik.Reporting.PageBreak.Before
            ElseIf (_pageBreakAfter) Then
                section.PageBreak = Telerik.Reporting.PageBreak.After
            Else
                section.PageBreak = Telerik.Reporting.PageBreak.None
            End If

            _report.AddSection(section)

            ' Each call adds another section to the same report before wrapping it.
            Return _report.RenderToSubReport()
        End Function
    End Class

End Namespace
