' Wraps a Telerik WinForms report viewer around the report document that a ReportHelper renders,
' fed in through an InstanceReportSource. The constructor docks the viewer to fill its parent and
' opens in print preview at page width. It hides the history, refresh, stop, page setup and print
' preview buttons and the document map, keeps export, and renders immediately. The helper's
' ErrorMessage is read only after rendering and RefreshReport, and is shown in a message box when
' set.
Imports Telerik.WinControls
Imports RalnoRo.WinForms.Controls.Base
Imports RalnoRo.WinForms.Settings
Imports RalnoRo.WinForms.Helpers
Imports RalnoRo.Reporting.Helpers
Imports Telerik.ReportViewer.WinForms

Namespace Controls.ReportViewers
    Public Class ReportViewer

        Public Property Control As Telerik.ReportViewer.WinForms.ReportViewer

        Sub New(ByVal reportHelper As ReportHelper)
            Me.Control = New Telerik.ReportViewer.WinForms.ReportViewer
            Dim Source = New Telerik.Reporting.InstanceReportSource
            Control.Dock = DockStyle.Fill
            Source.ReportDocument = reportHelper.RenderAsReportDocument
            Control.ReportSource = Source
            Control.ViewMode = ViewMode.PrintPreview
            Control.ZoomMode = ZoomMode.PageWidth
            With Control
                .ShowHistoryButtons = False
                .ShowRefreshButton = False
                .ShowStopButton = False
                .ShowPageSetupButton = False
                .ShowPrintPreviewButton = False
                .ShowExportButton = True
                .DocumentMapVisible = False
            End With
            Control.RefreshReport()
            If reportHelper.ErrorMessage IsNot Nothing Then
                MessageBoxHelper.ShowOK(reportHelper.ErrorMessage, False)
            End If
        End Sub

    End Class

End Namespace
