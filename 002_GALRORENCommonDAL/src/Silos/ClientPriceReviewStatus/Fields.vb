' Column-name constants for the review status data, each value equal to its own name.
Namespace Silos.ClientPriceReviewStatus
  Public Module Fields
    Public CLIENTPRICEREVIEWSTATUSID As String = "CLIENTPRICEREVIEWSTATUSID"
    Public CLIENTPRICEREVIEWSTATUSNAME As String = "CLIENTPRICEREVIEWSTATUSNAME"
  End Module
End Namespace
