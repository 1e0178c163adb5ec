' Names the columns of these report rows; the fields are public and writable, so any assignment
' changes the name every reader uses.
Option Explicit On
Option Strict On

Namespace Silos.SalesOrderLine_FailedInWarranty_ReportList
''' <summary>
''' SalesOrderLine_FailedInWarranty_ReportList table field variables.
''' </summary>
''' <remarks></remarks>
Public Module Fields
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    Public SALESORDERID As String = "SALESORDERID"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
End Module
End Namespace
