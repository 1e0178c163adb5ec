' Empties the cache collections of this silo and five related silos after a write, so their next
' reads fetch fresh rows from the database. API.Save and API.Delete call these methods from their
' Finally blocks.
Option Strict On
Option Explicit On
Option Infer Off

Imports GALROREN.Common.DAL.Helpers
Imports GALROREN.Common.Helpers

Namespace Silos.ManufacturerModel

    Public Class CacheExpiry

        ''' <summary>
        ''' Each collection is emptied whole, not only the entries that touch the saved record.
        ''' </summary>
        Public Shared Sub ExpireSaveRelatedCache()

            ' Add manual expiry logic here
            APSV.DataLayer.AssetModel.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Manufacturer_ByAssetModel.CacheItemList.Clear()
            APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
            APSV.DataLayer.ManufacturerModel.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()

        End Sub

        ''' <summary>
        ''' Clears exactly the same six collections as ExpireSaveRelatedCache.
        ''' </summary>
        Public Shared Sub ExpireDeleteRelatedCache()

            ' Add manual expiry logic here
            APSV.DataLayer.AssetModel.CacheItemList.Clear()
            APSV.DataLayer.AssetModel_SimpleList.CacheItemList.Clear()
            APSV.DataLayer.Manufacturer_ByAssetModel.CacheItemList.Clear()
            APSV.DataLayer.Manufacturer_ByModelGroupOrAssetModel.CacheItemList.Clear()
            APSV.DataLayer.ManufacturerModel.CacheItemList.Clear()
            APSV.DataLayer.SalesOrderLine_Validate.CacheItemList.Clear()

        End Sub

    End Class

End Namespace
