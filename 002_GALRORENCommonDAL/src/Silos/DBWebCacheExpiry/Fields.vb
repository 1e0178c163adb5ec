' Holds the PROCID name string as a shared, writable module field.
Namespace Silos.DBWebCacheExpiry

    Public Module Fields

        Public PROCID As String = "PROCID"
    End Module

End Namespace
