' Public module-level strings naming the VAT rate columns: date range, current flag, last-updated
' text, rate, the two IDs and traffic light. Each value equals its field name.
Namespace Silos.VATRate
    Public Module Fields
        Public FROMDATE As String = "FROMDATE"
        Public ISCURRENT As String = "ISCURRENT"
        Public LASTUPDATEDTEXT As String = "LASTUPDATEDTEXT"
        Public TODATE As String = "TODATE"
        Public VATRATE As String = "VATRATE"
        Public VATRATEID As String = "VATRATEID"
        Public VATTYPEID As String = "VATTYPEID"
        Public TRAFFICLIGHTID As String = "TRAFFICLIGHTID"
    End Module
End Namespace
