Namespace Interfaces
    ''' <summary>
    ''' A report the program can render, save, print or show: it names its document and builds a
    ''' RalnoRoReport on demand (see Helpers.ReportHelper).
    ''' </summary>
    Public Interface IReport
        ReadOnly Property DocumentFileName As String
        Function GenerateReport() As Rendering.RalnoRoReport
    End Interface
End Namespace
