' Keeps two module-wide cache entries for the manufacturer list grid and decides whether they may
' still be used.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Manufacturer.List

Module Grid_DATA

    Public Property CacheItem As CacheItem
    Public Property ManufacturerClientID_CACHEITEM As CacheItem

    ''' <summary>
    ''' Returns False and clears an entry when the data layer no longer holds it or its expiry time
    ''' has passed; a missing client entry is allowed, but a missing main entry is not.
    ''' </summary>
    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not APSV.DataLayer.Manufacturer.CacheExists(CacheItem.CacheItemID) Or
          CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        ElseIf ManufacturerClientID_CACHEITEM IsNot Nothing AndAlso
          (Not APSV.DataLayer.Client_SimpleList.CacheExists(ManufacturerClientID_CACHEITEM.CacheItemID) Or
           Not ManufacturerClientID_CACHEITEM.ExpiryDateTime > Date.Now) Then
            ManufacturerClientID_CACHEITEM = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module

End Namespace
