' Keeps the shared cache entries this editor loads, one for its main data and an optional one for
' the stocktake list, and checks that they are still usable.
Imports GALROREN.Common.Helpers.APSV

Namespace StocktakeStockLocation_HandlingUnit.Editor
Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property StocktakeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
#Region "HELPER FUNCTIONS"
    ''' <summary>
    ''' Returns False when the main entry is absent, gone from the data layer or expired, and clears
    ''' a stale entry so it is reloaded. A missing list entry passes, but a present stale one fails;
    ''' expiry exactly now counts as expired.
    ''' </summary>
    Function IsValid() As Boolean
        If CacheItem Is Nothing Then Return False

        If Not DataLayer.StocktakeStockLocation.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        If StocktakeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not DataLayer.Stocktake_SimpleList.CacheExists(StocktakeIDComboBox_CACHEITEM.CacheItemID) Or StocktakeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
            StocktakeIDComboBox_CACHEITEM = Nothing
            Return False
        End If

        Return True
    End Function

#End Region
End Module
End Namespace
