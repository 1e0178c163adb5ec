' Holds the grid's cached list and an optional service contract lookup item as shared module
' state. IsValid reports whether both are still usable against their data-layer caches, and clears
' whichever one has vanished or expired.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers.APSV


Namespace SalesOrderLine_RepatAssetDecisionInProgress.Details


    Friend Module Grid_DATA

        Public Property CacheItem As DAL.Framework.CacheItem
        Public Property ServiceContractID_CACHEITEM As DAL.Framework.CacheItem

        ''' <summary>
        ''' The list item is required; the service contract item is optional, so Nothing passes and
        ''' only a present but stale item fails.
        ''' </summary>
        Public Function IsValid() As Boolean

            'Check if the global CacheItem object is valid
            If (CacheItem Is Nothing) Then
                Return False
            End If

            If Not DataLayer.SalesOrderLine_RepatAssetDecisionInProgressList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            'Check if the global ServiceContractID_CACHEITEM object is valid
            If ServiceContractID_CACHEITEM IsNot Nothing Then
                If Not DataLayer.ServiceContract_SimpleList.CacheExists(ServiceContractID_CACHEITEM.CacheItemID) Or ServiceContractID_CACHEITEM.ExpiryDateTime <= Date.Now Then
                    ServiceContractID_CACHEITEM = Nothing
                    Return False
                End If
            End If


            Return True

        End Function


    End Module

End Namespace
