' Empties the shared data layer's cached DBScheduleJob entries; it is called after each reset
' attempt.
Imports GALROREN.Common.DAL.Helpers

Namespace Silos.DBScheduleJob_Reset
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        GALROREN.Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList.Clear()
    End Sub

End Class
End Namespace
