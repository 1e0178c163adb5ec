Namespace Silos.ServiceContractItemImport_Validate
''' <summary>
''' Empty expiry hook: validation runs clear no cached data.
''' </summary>
Public Class CacheExpiry
  Public Shared Sub ExpireProcessRelatedCache()
  End Sub
End Class
End Namespace
