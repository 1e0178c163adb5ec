' Declares the asset-list silo's CacheExpiry class, which defines no members.
Namespace Silos.DestructionCertificate_AssetList

  Public Class CacheExpiry

  End Class

End Namespace
