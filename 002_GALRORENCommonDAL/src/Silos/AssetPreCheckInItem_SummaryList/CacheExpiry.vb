' Declares a class that, as shown, has no members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.AssetPreCheckInItem_SummaryList
Public Class CacheExpiry

End Class
End Namespace
