Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Haulier.List

Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Property HaulierTypeID_CACHEITEM As CacheItem

    ''' <summary>
    ''' A missing haulier type cache item still counts as valid. Written after Manufacturer.List's
    ''' Grid_DATA. Expired or vanished cache items are
    ''' cleared so the next load fetches them again; an expiry equal to now counts as expired.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not APSV.DataLayer.Haulier.CacheExists(CacheItem.CacheItemID) Or
          CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        ElseIf HaulierTypeID_CACHEITEM IsNot Nothing AndAlso
          (Not APSV.DataLayer.HaulierType.CacheExists(HaulierTypeID_CACHEITEM.CacheItemID) Or
           Not HaulierTypeID_CACHEITEM.ExpiryDateTime > Date.Now) Then
            HaulierTypeID_CACHEITEM = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module

End Namespace
