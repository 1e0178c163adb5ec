' Declares CacheExpiry, an empty class with no members.
Imports GALROREN.Common.DAL.Framework

Namespace Silos.ConveyorMode

Public Class CacheExpiry
End Class
End Namespace
