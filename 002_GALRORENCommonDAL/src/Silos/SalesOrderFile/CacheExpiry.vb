Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.SalesOrderFile

''' <summary>
''' Clears every silo cache whose rows depend on sales order file links, including this silo's own
''' list.
''' </summary>
Public Class CacheExpiry

#Region "Methods"

    ''' <summary>
    ''' Save and delete clear the same set of caches; a new dependent silo has to be added to both
    ''' methods.
    ''' </summary>
    Public Shared Sub ExpireSaveRelatedCache()

        'Expire any cache in Silos that load up related tables based on a relationship with this table
        APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()

    End Sub

    Public Shared Sub ExpireDeleteRelatedCache()

        'Expire any cache in Silos that load up related tables based on a relationship with this table
        APSV.DataLayer.FileRef_OrphanList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Add.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_List.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Report.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_SalesOrderLoadList.CacheItemList.Clear()
        APSV.DataLayer.SalesOrder_Search.CacheItemList.Clear()
        APSV.DataLayer.SalesOrderFile.CacheItemList.Clear()

    End Sub

#End Region

End Class

End Namespace
