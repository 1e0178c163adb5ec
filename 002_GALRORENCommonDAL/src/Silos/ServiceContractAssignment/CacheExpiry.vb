Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_AuditTrail
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_ServiceContractID
Imports GALROREN.Common.DAL.Silos.SalesOrderLine_WebAuditTrail
Imports GALROREN.Common.DAL.Silos.ServiceContract
Imports GALROREN.Common.DAL.Silos.ServiceContract_List
Imports GALROREN.Common.DAL.Silos.ServiceContract_SimpleList
Imports GALROREN.Common.DAL.Silos.ServiceContractAssignment_List

Namespace Silos.ServiceContractAssignment
   ''' <summary>
   ''' Clears every cache that can hold data changed by an assignment save or delete.
   ''' </summary>
   Public Class CacheExpiry

      ''' <summary>
      ''' List all Related Child Procedures and Cache Compare Procedures here that have cache relying on this one, and clear their cache
      ''' </summary>
      ''' <remarks></remarks>
      Public Shared Sub ExpireSaveRelatedCache()

         ' Each silo's whole list is targeted, not only entries for the changed ID.
         APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
         APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
         APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
         APSV.DataLayer.ServiceContract.CacheItemList.Clear()
         APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
         APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
         ' Includes this silo's own cache, so the next Get for any assignment goes to the
         ' database.
         APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
         APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()

      End Sub

      ''' <summary>
      ''' List all Related Child Procedures and Cache Compare Procedures here that have cache relying on this one, and clear their cache
      ''' </summary>
      ''' <remarks></remarks>
      Public Shared Sub ExpireDeleteRelatedCache()

         ' Same set as the save path; a silo added to one list belongs in the other too.
         APSV.DataLayer.SalesOrderLine_AuditTrail.CacheItemList.Clear()
         APSV.DataLayer.SalesOrderLine_ServiceContractID.CacheItemList.Clear()
         APSV.DataLayer.SalesOrderLine_WebAuditTrail.CacheItemList.Clear()
         APSV.DataLayer.ServiceContract.CacheItemList.Clear()
         APSV.DataLayer.ServiceContract_List.CacheItemList.Clear()
         APSV.DataLayer.ServiceContract_SimpleList.CacheItemList.Clear()
         APSV.DataLayer.ServiceContractAssignment.CacheItemList.Clear()
         APSV.DataLayer.ServiceContractAssignment_List.CacheItemList.Clear()

      End Sub

   End Class
End Namespace
