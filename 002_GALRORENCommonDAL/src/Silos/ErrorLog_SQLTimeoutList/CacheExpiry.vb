' No members are declared here; nothing is expired.
Namespace Silos.ErrorLog_SQLTimeoutList
Public Class CacheExpiry
End Class
End Namespace
