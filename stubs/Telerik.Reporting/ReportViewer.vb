' Stand-in for the Telerik Reporting WinForms report viewer (not to be had here): a control that
' shows the report's pages as images, one under the other, with an optional button that saves
' the report as a PDF.
Imports System.Drawing
Imports System.Windows.Forms
Imports Telerik.Reporting.Processing

Namespace Telerik.ReportViewer.WinForms

    Public Enum ViewMode
        Interactive
        PrintPreview
    End Enum

    Public Enum ZoomMode
        FullPage
        PageWidth
    End Enum

    Public Class ReportViewer
        Inherits UserControl

        Private ReadOnly _pagesPanel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .BackColor = Color.Gray}
        Private ReadOnly _toolbar As New ToolStrip With {.Dock = DockStyle.Top}
        Private ReadOnly _exportButton As New ToolStripButton("Export to PDF")

        Public Property ReportSource As Telerik.Reporting.ReportSource
        ''' <summary>
        ''' ViewMode, ZoomMode, the Show*Button flags other than ShowExportButton, and
        ''' DocumentMapVisible are only stored. Unlike the Telerik viewer, RefreshReport always lays
        ''' every page out at the fixed 96/72 scale, and no history, refresh, stop, page setup,
        ''' print preview or document map controls are ever shown.
        ''' </summary>
        Public Property ViewMode As ViewMode
        Public Property ZoomMode As ZoomMode
        Public Property ShowHistoryButtons As Boolean
        Public Property ShowRefreshButton As Boolean
        Public Property ShowStopButton As Boolean
        Public Property ShowPageSetupButton As Boolean
        Public Property ShowPrintPreviewButton As Boolean
        Public Property DocumentMapVisible As Boolean

        Public Property ShowExportButton As Boolean
            Get
                Return _exportButton.Visible
            End Get
            Set(value As Boolean)
                _exportButton.Visible = value
            End Set
        End Property

        Public Sub New()
            _toolbar.Items.Add(_exportButton)
            AddHandler _exportButton.Click, AddressOf ExportClicked
            Controls.Add(_pagesPanel)
            Controls.Add(_toolbar)
        End Sub

        ''' <summary>Renders the report source again and shows its pages.</summary>
        Public Sub RefreshReport()
            For Each c As Control In _pagesPanel.Controls
                c.Dispose()
            Next
            _pagesPanel.Controls.Clear()
            If ReportSource Is Nothing Then Return
            Dim pages = ReportProcessor.LayOut(ReportProcessor.ReportOf(ReportSource), New PdfOutput)
            Dim scale = 96.0F / 72.0F
            For Each page In pages
                Dim bmp = GdiOutput.ToBitmap(page, scale)
                _pagesPanel.Controls.Add(New PictureBox With {.Image = bmp, .Size = bmp.Size, .Margin = New Padding(10), .BorderStyle = BorderStyle.FixedSingle})
            Next
        End Sub

        Private Sub ExportClicked(sender As Object, e As EventArgs)
            If ReportSource Is Nothing Then Return
            Using dialog As New SaveFileDialog With {.Filter = "PDF (*.pdf)|*.pdf", .FileName = If(ReportProcessor.ReportOf(ReportSource).DocumentName, "Report") & ".pdf"}
                If dialog.ShowDialog(Me) = DialogResult.OK Then
                    Dim result = New ReportProcessor().RenderReport("PDF", ReportSource, Nothing)
                    If result.DocumentBytes IsNot Nothing Then IO.File.WriteAllBytes(dialog.FileName, result.DocumentBytes)
                End If
            End Using
        End Sub
    End Class

End Namespace
