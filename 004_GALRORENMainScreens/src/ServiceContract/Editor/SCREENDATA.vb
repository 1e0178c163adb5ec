' Holds shared, module-level handles to cache entries for the service contract editor: one for the
' record itself and one for each combo box list. IsValid checks each handle against its data-layer
' cache and its expiry time, and clears the first stale one it finds.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace ServiceContract.Editor


    Module SCREENDATA

        Public Property CacheItem As CacheItem
        Public Property AssetTypeIDComboBox_CACHEITEM As CacheItem
        Public Property ClientIDComboBox_CACHEITEM As CacheItem
        Public Property ServiceTypeIDComboBox_CACHEITEM As CacheItem


        ''' <summary>
        ''' The record handle is required, but each list handle may be Nothing and still pass.
        ''' Checks stop at the first failure, so one call clears at most one handle.
        ''' </summary>
        Function IsValid() As Boolean

            If CacheItem Is Nothing Then
                Return False
            ElseIf Not Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract.CacheExists(CacheItem.CacheItemID) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            ElseIf AssetTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Global.GALROREN.Common.Helpers.APSV.DataLayer.AssetType_SimpleList.CacheExists(AssetTypeIDComboBox_CACHEITEM.CacheItemID) Or AssetTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                AssetTypeIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf ClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Global.GALROREN.Common.Helpers.APSV.DataLayer.Client_SimpleList.CacheExists(ClientIDComboBox_CACHEITEM.CacheItemID) Or ClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ClientIDComboBox_CACHEITEM = Nothing
                Return False
            ElseIf ServiceTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Global.GALROREN.Common.Helpers.APSV.DataLayer.ServiceType.CacheExists(ServiceTypeIDComboBox_CACHEITEM.CacheItemID) Or ServiceTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ServiceTypeIDComboBox_CACHEITEM = Nothing
                Return False

            Else
                Return True
            End If

        End Function


    End Module

End Namespace
