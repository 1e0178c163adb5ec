' Empties the cache lists of five error-log silos on APSV.DataLayer. The retry Execute calls it
' after every run, on success or failure, so the timeout Get methods query the database again.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ErrorLog_Retry
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.UnauthorisedSession.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_SQLTimeoutAlertText.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_SQLTimeoutList.CacheItemList.Clear()
        APSV.DataLayer.ErrorLog_Summary.CacheItemList.Clear()
    End Sub
End Class
End Namespace
