' Holds the cache handles shared by the stock cage editor screen: one for the edited record and
' ten for the lists behind its combo boxes. Because these are module properties, they keep their
' values between calls and are shared by every caller. IsValid tests the record handle first, then
' each list handle in a fixed order. The first handle it finds missing from its data-layer cache
' or past its expiry time is set to Nothing, and the function returns False without checking the
' rest.
Namespace StockLocation_StockCage.Editor

Friend Module SCREENDATA

    ''' <summary>
    ''' The handle for the edited record. IsValid needs it to be set, so while it is Nothing the
    ''' screen data is never valid.
    ''' </summary>
    Public Property CacheItem As Common.DAL.Framework.CacheItem
    ''' <summary>
    ''' Each combo box handle is optional. A handle left as Nothing is skipped by IsValid and does
    ''' not count against validity.
    ''' </summary>
    Public Property AssetTypeIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property ConsignmentClientIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property LocationIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageFailureCategoryIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageOwnerClientIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageReturnReasonIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageAssetModelIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageAssetStatusIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageServiceContractIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem
    Public Property StockCageModelGroupIDComboBox_CACHEITEM As Common.DAL.Framework.CacheItem

    ''' <summary>
    ''' Returns True only when the record handle is set and live, and every list handle that is set
    ''' is also live. Clearing a stale list handle changes the next call. For example, if
    ''' AssetTypeIDComboBox_CACHEITEM expired at 10:00, a call at 10:01 clears it and returns False.
    ''' A second call then skips the now-empty handle and can return True.
    ''' </summary>
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' An expiry time equal to Date.Now already counts as expired. Or does not short-circuit,
        ' so both conditions are evaluated.
        If Not Common.Helpers.APSV.DataLayer.StockLocation_StockCage.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            CacheItem = Nothing
            Return False
        End If

        ' Each list handle is looked up in the data-layer cache class for its own list, so an ID
        ' is only checked against the cache that issued it.
        If AssetTypeIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeIDComboBox_CACHEITEM.CacheItemID) Or AssetTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                AssetTypeIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If ConsignmentClientIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ConsignmentClientIDComboBox_CACHEITEM.CacheItemID) Or ConsignmentClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                ConsignmentClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If LocationIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.Location.CacheExists(LocationIDComboBox_CACHEITEM.CacheItemID) Or LocationIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                LocationIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If StockCageFailureCategoryIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(StockCageFailureCategoryIDComboBox_CACHEITEM.CacheItemID) Or StockCageFailureCategoryIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageFailureCategoryIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        ' The owner list is checked against Client_OwnerList, while the consignment client list
        ' above uses Client_SimpleList, even though both hold client IDs.
        If StockCageOwnerClientIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(StockCageOwnerClientIDComboBox_CACHEITEM.CacheItemID) Or StockCageOwnerClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageOwnerClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If StockCageReturnReasonIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.ReturnReason.CacheExists(StockCageReturnReasonIDComboBox_CACHEITEM.CacheItemID) Or StockCageReturnReasonIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageReturnReasonIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If StockCageAssetModelIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.AssetModel_InclUnknown.CacheExists(StockCageAssetModelIDComboBox_CACHEITEM.CacheItemID) Or StockCageAssetModelIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageAssetModelIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If StockCageAssetStatusIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.AssetStatus.CacheExists(StockCageAssetStatusIDComboBox_CACHEITEM.CacheItemID) Or StockCageAssetStatusIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageAssetStatusIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        If StockCageServiceContractIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(StockCageServiceContractIDComboBox_CACHEITEM.CacheItemID) Or StockCageServiceContractIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageServiceContractIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        ' This is the last check. Getting past it means every handle that was set still exists and
        ' has not expired.
        If StockCageModelGroupIDComboBox_CACHEITEM IsNot Nothing Then
            If Not Common.Helpers.APSV.DataLayer.ModelGroup.CacheExists(StockCageModelGroupIDComboBox_CACHEITEM.CacheItemID) Or StockCageModelGroupIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
                StockCageModelGroupIDComboBox_CACHEITEM = Nothing
                Return False
            End If

        End If
        'we have the cacheitem and that has not yet expired

        Return True
    End Function

End Module

End Namespace
