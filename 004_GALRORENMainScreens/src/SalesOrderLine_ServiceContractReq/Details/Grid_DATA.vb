' Checks whether the cached grid data handle is still usable, and clears it when its
' SalesOrderLine_IsCheckedInServiceContractReq entry is gone or expired.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_ServiceContractReq.Details
    Module Grid_DATA
        Public Property CacheItem As DAL.Framework.CacheItem
        Public Function IsValid() As Boolean

            ' Nothing means no grid data has been cached, so it is reported invalid.
            If CacheItem Is Nothing Then Return False

            If Not DataLayer.SalesOrderLine_IsCheckedInServiceContractReq.CacheExists(CacheItem.CacheItemID) _
                Or CacheItem.ExpiryDateTime <= DateTime.Now Then

                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module
End Namespace
