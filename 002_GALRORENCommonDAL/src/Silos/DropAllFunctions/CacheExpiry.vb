' Provides the hook that DropAllFunctions.API.Execute calls in its Finally block after each run.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.DropAllFunctions

Public Class CacheExpiry

  Public Shared Sub ExpireProcessRelatedCache()

  End Sub

End Class

End Namespace
