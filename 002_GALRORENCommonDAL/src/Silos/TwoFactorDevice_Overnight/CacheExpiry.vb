' Empties the TwoFactorDevice API cache list, so later Get calls query afresh.
Imports GALROREN.Common.Helpers

Namespace Silos.TwoFactorDevice_Overnight


Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.TwoFactorDevice.CacheItemList.Clear()
    End Sub
End Class


End Namespace
