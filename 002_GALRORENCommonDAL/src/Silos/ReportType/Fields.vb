' Holds the ReportType column names as public module-level strings.
Namespace Silos.ReportType
Public Module Fields

  Public REPORTTYPEID As String = "REPORTTYPEID"
  Public REPORTTYPENAME As String = "REPORTTYPENAME"

End Module
End Namespace
