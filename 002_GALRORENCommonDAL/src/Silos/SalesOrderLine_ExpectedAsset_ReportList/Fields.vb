' Names the report columns as strings, so code reads row fields by these names rather than by
' literals.
Option Explicit On
Option Strict On

Namespace Silos.SalesOrderLine_ExpectedAsset_ReportList
''' <summary>
''' SalesOrderLine_ExpectedAsset_ReportList table field variables.
''' </summary>
''' <remarks></remarks>
Public Module Fields
    Public ASSETTYPENAME As String = "ASSETTYPENAME"
    ''' <summary>
    ''' ApplyLinq reads this and ISTRIAGEREFURBISHMENT as Boolean flags when filtering cached rows.
    ''' </summary>
    Public ISDISPOSAL As String = "ISDISPOSAL"
    Public ISTRIAGEREFURBISHMENT As String = "ISTRIAGEREFURBISHMENT"
    Public SALESORDERID As String = "SALESORDERID"
    Public TOTALASSETCOUNT As String = "TOTALASSETCOUNT"
End Module
End Namespace
