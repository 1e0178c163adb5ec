' Column-name strings for the summary list, each equal to its own identifier.
Namespace Silos.AssetPreCheckInItem_SummaryList
Public Module Fields

  Public ASSETPRECHECKINITEMCOUNT As String = "ASSETPRECHECKINITEMCOUNT"
  Public ASSETPRECHECKINSTATUSID As String = "ASSETPRECHECKINSTATUSID"
  Public ASSETPRECHECKINSTATUSNAME As String = "ASSETPRECHECKINSTATUSNAME"

End Module
End Namespace
