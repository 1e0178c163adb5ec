' Declares an empty cache-expiry class for the pending report file data.
Namespace Silos.ReportFile_Pending

	Public Class CacheExpiry


	End Class

End Namespace
