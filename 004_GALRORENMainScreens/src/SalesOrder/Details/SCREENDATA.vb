Namespace SalesOrder.Details

    ''' <summary>
    ''' Cache items of the sales order screen: the order itself and its combo box lists.
    ''' Written from its callers in this folder (DataBinder, BusinessLogic, Configuration.ShowScreen).
    ''' An item that is gone from the data layer or has expired is cleared and makes IsValid False.
    ''' </summary>
    Friend Module SCREENDATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
        Public Property CollectionAddressIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ClientInvoiceGroupTypeIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ClientInvoiceGroupIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If CacheItem IsNot Nothing AndAlso (APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If
            If CollectionAddressIDComboBox_CACHEITEM IsNot Nothing AndAlso (APSV.DataLayer.Address_BySalesOrderID.CacheExists(CollectionAddressIDComboBox_CACHEITEM.CacheItemID) = False Or CollectionAddressIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                CollectionAddressIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If ClientInvoiceGroupTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (APSV.DataLayer.ClientInvoiceGroupType.CacheExists(ClientInvoiceGroupTypeIDComboBox_CACHEITEM.CacheItemID) = False Or ClientInvoiceGroupTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ClientInvoiceGroupTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            If ClientInvoiceGroupIDComboBox_CACHEITEM IsNot Nothing AndAlso (APSV.DataLayer.ClientInvoiceGroup.CacheExists(ClientInvoiceGroupIDComboBox_CACHEITEM.CacheItemID) = False Or ClientInvoiceGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ClientInvoiceGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

End Namespace
