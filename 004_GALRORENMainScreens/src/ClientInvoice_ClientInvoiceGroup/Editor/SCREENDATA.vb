' Module-wide cache of the last fetched client and invoice-group lists, shared by every use of
' this editor in the process. IsValid drops entries whose data-layer cache is gone or expired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Silos
Imports APSV = GALROREN.Common.Helpers.APSV

Namespace ClientInvoice_ClientInvoiceGroup.Editor
    Module SCREENDATA
        Public Property ClientIDComboBox_CACHEITEM As CacheItem
        Public Property ClientInvoiceGroupIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns False at the first stale entry, so if both are stale only the client entry is
        ''' cleared on that call. An entry that is Nothing counts as valid.
        ''' </summary>
        Public Function IsValid() As Boolean
            If ClientIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (Not APSV.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) _
                        Or ClientIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If ClientInvoiceGroupIDComboBox_CACHEITEM IsNot Nothing _
                AndAlso (Not APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupIDComboBox_CACHEITEM.CacheItemID) _
                        Or ClientInvoiceGroupIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
                ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function

    End Module
End Namespace
