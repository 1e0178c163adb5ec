' Declares CacheExpiry as a class with no members.
Namespace Silos.ServiceContractAssignment_List

    Public Class CacheExpiry

    End Class

End Namespace
