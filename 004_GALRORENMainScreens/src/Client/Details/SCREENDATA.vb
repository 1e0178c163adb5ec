' Holds the cache entry for the client details screen and one entry for each of three combo box
' lists, and checks that they are still usable. The main entry is required. A combo box entry that
' is Nothing is skipped rather than treated as a failure. The checks run in order, and the first
' stale entry is set to Nothing and makes the method return False without checking the entries
' after it.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace Client.Details
Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property AccountManagerUIDComboBox_CACHEITEM As CacheItem
    Public Property DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM As CacheItem
    Public Property InvoiceFrequencyIDComboBox_CACHEITEM As CacheItem

    Public Function IsValid() As Boolean
        ' Without a main entry the screen data is never valid, whatever the combo box entries
        ' hold.
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.Client.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If
        ' Each combo box entry is checked against its own data layer list, not the client cache.
        If AccountManagerUIDComboBox_CACHEITEM IsNot Nothing Then
          If Not APSV.DataLayer.DBUser_SimpleList.CacheExists(AccountManagerUIDComboBox_CACHEITEM.CacheItemID) Or AccountManagerUIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            AccountManagerUIDComboBox_CACHEITEM = Nothing
            Return False
          End If
        End If

        If DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM IsNot Nothing Then
          If Not APSV.DataLayer.ClientInvoiceGroupType.CacheExists(DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM.CacheItemID) Or DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            DefaultClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
            Return False
          End If
        End If

        If InvoiceFrequencyIDComboBox_CACHEITEM IsNot Nothing Then
          If Not APSV.DataLayer.InvoiceFrequency.CacheExists(InvoiceFrequencyIDComboBox_CACHEITEM.CacheItemID) Or InvoiceFrequencyIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
            InvoiceFrequencyIDComboBox_CACHEITEM = Nothing
            Return False
          End If
        End If

        ' Reached only when the main entry is live and each combo box entry is either Nothing or
        ' still live.
        Return True

    End Function

End Module
End Namespace
