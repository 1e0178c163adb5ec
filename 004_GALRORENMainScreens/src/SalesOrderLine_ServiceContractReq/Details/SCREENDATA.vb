' Checks the cache handle behind the service contract combo box, and clears it when its
' ServiceContract_SimpleList entry is gone or expired.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ServiceContractReq.Details
    Module SCREENDATA
        Public Property ServiceContractIDComboBox_CACHEITEM As DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            ' Unlike the other modules, a Nothing handle counts as valid here. Only an existing
            ' but stale handle returns False.
            If ServiceContractIDComboBox_CACHEITEM IsNot Nothing AndAlso
               (Not DataLayer.ServiceContract_SimpleList.CacheExists _
                    (ServiceContractIDComboBox_CACHEITEM.CacheItemID) _
                Or ServiceContractIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

                ServiceContractIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True
        End Function
    End Module
End Namespace
