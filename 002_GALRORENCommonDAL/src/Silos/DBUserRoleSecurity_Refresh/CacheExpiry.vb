' Clears the eight permission- and security-related caches after a security refresh, so that their
' next reads go back to the database instead of returning data computed before the refresh.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.DBUserRoleSecurity_Refresh
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()

        APSV.DataLayer.AssetStatus.CacheItemList.Clear
        APSV.DataLayer.SalesOrderLine_DestructionApprovalList.CacheItemList.Clear
        APSV.DataLayer.DBUserPermission.CacheItemList.Clear
        APSV.DataLayer.DBUserRoleSecurity.CacheItemList.Clear
        APSV.DataLayer.DBUserRoleSecurity_IsFullAccess.CacheItemList.Clear
        APSV.DataLayer.DBUserRoleSecurity_List.CacheItemList.Clear
        APSV.DataLayer.Permissions.CacheItemList.Clear
        APSV.DataLayer.Permissions_Web.CacheItemList.Clear

    End Sub
End Class
End Namespace
