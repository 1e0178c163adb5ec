Imports GALROREN.Common.Helpers.APSV

Namespace ServiceItem.Editor
Module SCREENDATA
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Property ServiceItemTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property InvoiceLineTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Only the first failing check clears its entry, because the ElseIf chain stops there. A later
    ''' stale combo cache stays until the next call.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            IsValid = False
        ElseIf Not DataLayer.ServiceItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Now Then
            CacheItem = Nothing
            ' It's expired! Dump it and Reload the Screen
            IsValid = False
        ElseIf (Not ServiceItemTypeIDComboBox_CACHEITEM Is Nothing) AndAlso (Not DataLayer.ServiceItemType.CacheExists(ServiceItemTypeIDComboBox_CACHEITEM.CacheItemID) Or ServiceItemTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Now) Then
            ServiceItemTypeIDComboBox_CACHEITEM = Nothing
            ' It's expired! Dump it and Reload the Screen
            IsValid = False
        ElseIf (Not InvoiceLineTypeIDComboBox_CACHEITEM Is Nothing) AndAlso (Not DataLayer.InvoiceLineType_SimpleList.CacheExists(InvoiceLineTypeIDComboBox_CACHEITEM.CacheItemID) Or InvoiceLineTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Now) Then
            InvoiceLineTypeIDComboBox_CACHEITEM = Nothing
            ' It's expired! Dump it and Reload the Screen
            IsValid = False
        Else
            ' It passes all of our Cache tests!
            IsValid = True
        End If

    End Function

End Module
End Namespace
