Namespace Silos.DestructionApproval_InvalidImport
    ''' <summary>
    ''' Use this class as required to customise the CacheExpiryMinutes
    ''' </summary>
    Public Class CacheExpiry

    End Class

End Namespace
