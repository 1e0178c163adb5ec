' Declares CacheExpiry in this silo's namespace as a class without members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.UndoRepatAssetAction_InvalidImport
Public Class CacheExpiry

End Class

End Namespace
