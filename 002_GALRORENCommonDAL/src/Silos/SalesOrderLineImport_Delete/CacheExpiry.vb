' Empties the cached item lists of the eight SalesOrder and SalesOrderLine silos below. Execute
' calls it from its Finally block, so this clear follows every delete run, whether it succeeded or
' failed.
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderLineImport_Delete
Public Class CacheExpiry
    Public Shared Sub ExpireProcessRelatedCache()
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_InvalidImport.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderLine_ValidImport.CacheItemList.Clear()
    End Sub
End Class
End Namespace
