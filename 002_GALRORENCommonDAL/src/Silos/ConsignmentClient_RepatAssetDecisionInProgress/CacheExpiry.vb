' Declares an empty class that holds no state and performs no expiry.
Namespace Silos.ConsignmentClient_RepatAssetDecisionInProgress
Public Class CacheExpiry
End Class
End Namespace
