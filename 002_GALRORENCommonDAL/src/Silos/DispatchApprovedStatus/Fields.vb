' Column names of the dispatch approved status result, each stored as text.
Namespace Silos.DispatchApprovedStatus
    Public Module Fields
        Public DISPATCHAPPROVEDSTATUSID As String = "DISPATCHAPPROVEDSTATUSID"
        Public DISPATCHAPPROVEDSTATUSNAME As String = "DISPATCHAPPROVEDSTATUSNAME"
    End Module
End Namespace
