' Column-name strings for the status list, matching their identifiers.
Namespace Silos.AssetPreCheckInStatus
Public Module Fields

  Public ASSETPRECHECKINSTATUSID As String = "ASSETPRECHECKINSTATUSID"
  Public ASSETPRECHECKINSTATUSNAME As String = "ASSETPRECHECKINSTATUSNAME"

End Module
End Namespace
