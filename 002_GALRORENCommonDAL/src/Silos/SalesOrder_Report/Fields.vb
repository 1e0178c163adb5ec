' Holds column name strings for SalesOrder_Report data as public fields, one per column, so
' callers can read MasterData columns without literal strings.
Namespace Silos.SalesOrder_Report

    Public Module Fields

        ''' <summary>
        ''' The names are upper case; DataTable column lookup by name falls back to case-insensitive
        ''' matching when no exact-case column exists.
        ''' </summary>
        Public ACTUALDELIVERYDATETIME As String = "ACTUALDELIVERYDATETIME"
        Public CONSIGNMENTCLIENTNAME As String = "CONSIGNMENTCLIENTNAME"
        Public ISNONCONFORMING As String = "ISNONCONFORMING"
        Public ORIGINATORCLIENTNAME As String = "ORIGINATORCLIENTNAME"
        Public SALESORDERID As String = "SALESORDERID"
        Public SALESORDERNO As String = "SALESORDERNO"
        Public HASFOREIGNASSET As String = "HASFOREIGNASSET"
        Public SALESORDERLINEFOREIGNASSETCOUNT As String = "SALESORDERLINEFOREIGNASSETCOUNT"
        Public HASMISSINGASSET As String = "HASMISSINGASSET"
        Public REPORTDATE As String = "REPORTDATE"
        Public HASMULTIPLEDISPOSALASSETTYPE As String = "HASMULTIPLEDISPOSALASSETTYPE"
        Public HASMULTIPLEREPATRIATIONASSETTYPE As String = "HASMULTIPLEREPATRIATIONASSETTYPE"
        Public HASMULTIPLETRIAGEREFURBISHMENTASSETTYPE As String = "HASMULTIPLETRIAGEREFURBISHMENTASSETTYPE"
        Public HASPROCESSEDASSET As String = "HASPROCESSEDASSET"
        Public ISCONSIGNMENTCLIENTINSTALLER As String = "ISCONSIGNMENTCLIENTINSTALLER"

    End Module

End Namespace
