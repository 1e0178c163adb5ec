' Holds the cache entry for the manufacturer-model grid and the entries for the three lookup lists
' it depends on. IsValid reports whether the grid data can be reused without reloading.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace ManufacturerModel.List
Friend Module Grid_DATA

    Public Property CacheItem As CacheItem

    Public Property AssetTypeID_CACHEITEM As CacheItem
    Public Property AssetModelID_CACHEITEM As CacheItem
    Public Property ManufacturerID_CACHEITEM As CacheItem


    ''' <summary>
    ''' The grid entry itself is required, while each lookup entry is checked only when set. Any
    ''' entry whose cache is gone, or whose expiry is at or before now, is set to Nothing and the
    ''' check stops with False.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.ManufacturerModel.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        If AssetTypeID_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeID_CACHEITEM.CacheItemID) Or AssetTypeID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If AssetModelID_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.AssetModel_SimpleList.CacheExists(AssetModelID_CACHEITEM.CacheItemID) Or AssetModelID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetModelID_CACHEITEM = Nothing
                Return False
            End If
        End If
        If ManufacturerID_CACHEITEM IsNot Nothing Then
            If Not APSV.DataLayer.Manufacturer.CacheExists(ManufacturerID_CACHEITEM.CacheItemID) Or ManufacturerID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ManufacturerID_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True
    End Function

End Module
End Namespace
