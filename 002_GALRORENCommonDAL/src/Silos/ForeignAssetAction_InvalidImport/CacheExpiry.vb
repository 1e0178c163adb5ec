' Declares an empty class; it holds no members and no behaviour.
Namespace Silos.ForeignAssetAction_InvalidImport
Public Class CacheExpiry

End Class
End Namespace
