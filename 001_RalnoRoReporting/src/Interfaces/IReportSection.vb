Namespace Interfaces
    ''' <summary>
    ''' One block of a RalnoRoReport; it renders itself as a sub-report that the report stacks
    ''' below the previous block.
    ''' </summary>
    Public Interface IReportSection
        Function Render() As Telerik.Reporting.SubReport
    End Interface
End Namespace
