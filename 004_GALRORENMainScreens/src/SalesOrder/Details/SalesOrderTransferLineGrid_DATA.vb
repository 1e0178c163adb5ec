Namespace SalesOrder.Details

    ''' <summary>
    ''' Cache items of the SalesOrderTransferLine grid and its combo box columns.
    ''' Written from its callers in this folder (DataBinder, BusinessLogic, Configuration.ShowScreen).
    ''' An item that is gone from the data layer or has expired is cleared and makes IsValid False.
    ''' </summary>
    Friend Module SalesOrderTransferLineGrid_DATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem
        Public Property ServiceContractID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property SuggestedOwnerClientID_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If CacheItem IsNot Nothing AndAlso (APSV.DataLayer.SalesOrderTransferLine_List.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If
            If ServiceContractID_CACHEITEM IsNot Nothing AndAlso (APSV.DataLayer.ServiceContract_BySalesOrderID.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) = False Or ServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ServiceContractID_CACHEITEM = Nothing
                Return False
            End If
            If SuggestedOwnerClientID_CACHEITEM IsNot Nothing AndAlso (APSV.DataLayer.Client_OwnerList.CacheExists(SuggestedOwnerClientID_CACHEITEM.CacheItemID) = False Or SuggestedOwnerClientID_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                SuggestedOwnerClientID_CACHEITEM = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

End Namespace
