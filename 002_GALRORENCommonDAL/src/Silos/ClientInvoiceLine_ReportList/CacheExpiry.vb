' Declares no members, so this silo expires no other caches.
Namespace Silos.ClientInvoiceLine_ReportList
	Public Class CacheExpiry

	End Class
End Namespace
