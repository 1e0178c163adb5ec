' Declares an empty CacheExpiry class in the ClientInvoice_Web silo namespace.
Imports GALROREN.Common.DAL.Framework
Namespace Silos.ClientInvoice_Web

    Public Class CacheExpiry

    End Class

End Namespace
