' Wraps Telerik's ReportProcessor so that a render keeps its RenderingResult, and any error the
' processor reports through its Error event is captured in ProcessorException instead of being
' lost. Callers call RenderReport and then read RenderingResult and ProcessorException. The stored
' exception is cleared at the start of each render.
Imports RalnoRo.Reporting.Models
Imports Telerik.Reporting.Processing
Imports Telerik.Reporting


Public Class RalnoRoReportProcessor
    Private WithEvents _reportProcessor As New ReportProcessor
    Private _processorException As Exception
    Private _renderingResult As RenderingResult


    Public ReadOnly Property ProcessorException As Exception
        Get
            Return _processorException
        End Get
    End Property

    Public ReadOnly Property RenderingResult As RenderingResult
        Get
            Return _renderingResult
        End Get
    End Property

    Public Sub RenderReport(format As String, reportSource As ReportSource, deviceInfo As Hashtable)
        _processorException = Nothing
        _renderingResult = _reportProcessor.RenderReport(format, reportSource, deviceInfo)
    End Sub

    Private Sub ReportProcessorError(sender As Object, e As ErrorEventArgs) Handles _reportProcessor.[Error]
        ' RenderReport resets this first, so it keeps the error from the latest render.
        _processorException = e.Exception
    End Sub
End Class
