' Wraps a Telerik Report set up from a PageType so that section classes can build small reports
' and hand them out as sub-reports. The constructor copies the paper kind, orientation,
' continuous-paper flag, one uniform pixel margin and the content width onto the report. It sets a
' custom paper size only for PaperKind.Custom. Callers add detail sections with AddSection and may
' stage groups and sortings in the public lists. RenderToSubReport then moves the staged entries
' into the report and wraps that same report instance in a SubReport.
Imports RalnoRo.Reporting.Models
Imports System.Drawing.Printing
Imports Telerik.Reporting

Namespace Rendering
    Friend Class BaseReport
        Implements IDisposable

        Private ReadOnly _report As Report
        Private ReadOnly _pageType As PageType
        Private _disposedValue As Boolean

        ''' <summary>
        ''' Groups are staged here rather than on the report, and reach it only inside
        ''' RenderToSubReport.
        ''' </summary>
        Public ReadOnly Property Groups As New List(Of Telerik.Reporting.Group)

        Public ReadOnly Property Items As ReportItemBase.ItemCollection
            Get
                Return _report.Items
            End Get
        End Property

        Public ReadOnly Property Sortings As New List(Of Telerik.Reporting.Sorting)

        ''' <summary>
        ''' CType throws InvalidCastException if the report holds a data source that is not a
        ''' DataTable; with no data source set it yields Nothing.
        ''' </summary>
        Public ReadOnly Property DataSource As DataTable
            Get
                Return CType(_report.DataSource, System.Data.DataTable)
            End Get
        End Property

        ''' <summary>
        ''' Gives the page content width in pixels from the PageType, not the report's current
        ''' Width.
        ''' </summary>
        Public ReadOnly Property Width As Integer
            Get
                Return _pageType.Width
            End Get
        End Property

        Friend Sub New(ByVal pageType As PageType, Optional ByVal dataSource As Object = Nothing, Optional ByVal documentFileName As String = "Report")
            _pageType = pageType
            _report = New Report With {
                .DocumentName = documentFileName
            }

            _report.PageSettings.PaperKind = _pageType.PaperKind
            _report.PageSettings.Landscape = _pageType.IsLandscape
            _report.PageSettings.ContinuousPaper = _pageType.IsContinuousPaper

            _report.PageSettings.Margins.Left = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Margin)
            _report.PageSettings.Margins.Right = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Margin)
            _report.PageSettings.Margins.Top = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Margin)
            _report.PageSettings.Margins.Bottom = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Margin)

            If (_pageType.PaperKind = PaperKind.Custom) Then
                _report.PageSettings.PaperSize = New Telerik.Reporting.Drawing.SizeU(Telerik.Reporting.Drawing.Unit.Pixel(_pageType.PaperWidth), Telerik.Reporting.Drawing.Unit.Pixel(_pageType.PaperHeight))
            End If
            _report.Width = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Width)

            ' A Nothing argument leaves the report's data source unset.
            If (Not dataSource Is Nothing) Then
                _report.DataSource = dataSource
            End If
        End Sub

        Protected Overridable Sub Dispose(disposing As Boolean)
            If (Not _disposedValue) Then
                If (disposing) Then
                    _report.Dispose()
                End If
            End If
            ' This is set even when disposing is False, so a later Dispose() call no longer
            ' disposes the wrapped report.
            _disposedValue = True
        End Sub

        Friend Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Sub AddSection(ByVal section As ReportItemBase)
            _report.Items.Add(section)
            ' For landscape pages, Width is pulled back to the page type's width if it changed
            ' after construction; portrait reports keep whatever width they have.
            If (_report.PageSettings.Landscape) AndAlso (Not _report.Width = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Width)) Then
                _report.Width = Telerik.Reporting.Drawing.Unit.Pixel(_pageType.Width)
            End If
        End Sub

        Friend Function Render() As Report
            Return _report
        End Function

        ''' <summary>
        ''' Entries added to Groups or Sortings after this call do not reach the report. The
        ''' SubReport points at the report instance returned by Render itself.
        ''' </summary>
        Friend Function RenderToSubReport(Optional ByVal keepTogether As Boolean = False) As Telerik.Reporting.SubReport
            For Each theGroup As Group In Groups
                _report.Groups.Add(theGroup)
            Next

            For Each theSort As Telerik.Reporting.Sorting In Sortings
                _report.Sortings.Add(theSort)
            Next

            Return New SubReport With {
                      .ReportSource = New InstanceReportSource With {
                          .ReportDocument = Render()
                      },
                      .KeepTogether = keepTogether
                  }
        End Function

    End Class

End Namespace
