' Holds the cache entries behind the sales order add screen and reports whether all of them can
' still be used. Because this is a Module, the three entries are shared by every caller in the
' process, and IsValid both reads them and clears any that have failed.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports Telerik.WinControls
Imports Telerik.WinControls.UI
Imports GALROREN.Common.DAL

Namespace SalesOrder_Add.Editor

Friend Module SCREENDATA

    Public Property CacheItem As CacheItem
    Public Property ClientInvoiceGroupTypeIDComboBox_CACHEITEM As CacheItem
    Public Property ClientInvoiceGroupIDComboBox_CACHEITEM As CacheItem

    ' Check to see if the data stored in the cache is still valid.

    Function IsValid() As Boolean
        ' Check for the existence of the CacheItem.
        If CacheItem Is Nothing Then
            ' With no main entry, the cache is treated as invalid and the combo entries are not
            ' checked.
            Return False
        End If

        ' Check if the data still exists in the cache.
        If Not APSV.DataLayer.SalesOrder_Add.CacheExists(CacheItem.CacheItemID) = True OrElse CacheItem.ExpiryDateTime <= Date.Now Then
            ' An entry fails if the data layer no longer holds it or its expiry is now or in the
            ' past. Clearing it makes the next call fail at the Nothing check without asking the
            ' data layer again.
            CacheItem = Nothing
            Return False
        End If

        ' The combo entries are optional: a Nothing entry is skipped and does not invalidate the
        ' cache, while a set entry must pass the same existence and expiry test.
        If Not ClientInvoiceGroupTypeIDComboBox_CACHEITEM Is Nothing Then
            If Not APSV.DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeIDComboBox_CACHEITEM.CacheItemID) = True OrElse ClientInvoiceGroupTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        If Not ClientInvoiceGroupIDComboBox_CACHEITEM Is Nothing Then
            If Not APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupIDComboBox_CACHEITEM.CacheItemID) = True OrElse ClientInvoiceGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If
        End If

        Return True

    End Function

End Module


End Namespace
