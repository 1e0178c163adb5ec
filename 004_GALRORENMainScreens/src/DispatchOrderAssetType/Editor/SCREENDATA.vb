' Keeps the editor's cache handles in module-level state, shared by all code that uses the module,
' and checks whether they are still usable.
Imports GALROREN.Common.DAL.Framework

Namespace DispatchOrderAssetType.Editor
    Friend Module SCREENDATA


        Property CacheItem As CacheItem
        Property AssetTypeIDComboBox_CACHEITEM As CacheItem
        Property AssetModelIDComboBox_CACHEITEM As CacheItem

        ''' <summary>
        ''' Returns False if the main item is missing, gone from its data layer cache, or expired;
        ''' the combo items are checked only when set. The first stale entry is set to Nothing and
        ''' the function returns at once, so later entries are checked on the next call. Because the
        ''' test is &lt;=, an item whose expiry equals the current time counts as expired.
        ''' </summary>
        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            Dim inv As Boolean = False
            inv = inv Or (Not Common.Helpers.APSV.DataLayer.DispatchOrderAssetType.CacheExists(CacheItem.CacheItemID))
            inv = inv Or (CacheItem.ExpiryDateTime <= DateTime.Now)

            If inv Then

                CacheItem = Nothing
                Return False

            End If

            If AssetTypeIDComboBox_CACHEITEM IsNot Nothing Then

                inv = False
                inv = inv Or (Not Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeIDComboBox_CACHEITEM.CacheItemID))
                inv = inv Or (AssetTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)

                If inv Then

                    AssetTypeIDComboBox_CACHEITEM = Nothing
                    Return False

                End If

            End If

            If AssetModelIDComboBox_CACHEITEM IsNot Nothing Then

                inv = False
                inv = inv Or (Not Common.Helpers.APSV.DataLayer.AssetModel_InclAllModels.CacheExists(AssetModelIDComboBox_CACHEITEM.CacheItemID))
                inv = inv Or (AssetModelIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now)

                If inv Then

                    AssetModelIDComboBox_CACHEITEM = Nothing
                    Return False

                End If

            End If

            Return True

        End Function


    End Module
End Namespace
