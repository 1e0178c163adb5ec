' Empties the DBScheduleJob silo's cache after a schedule cancellation runs.
Namespace Silos.DBSchedule_Cancel
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList)
    End Sub

End Class
End Namespace
