' Empties the DBScheduleJob silo's cache after an immediate schedule run.
Namespace Silos.DBSchedule_Immediate
Public Class CacheExpiry

    Public Shared Sub ExpireProcessRelatedCache()
        DAL.Helpers.Extensions.Clear(Common.Helpers.APSV.DataLayer.DBScheduleJob.CacheItemList)
    End Sub

End Class
End Namespace
