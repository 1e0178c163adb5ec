' Keeps the single cache handle for the dispatch order list grid. IsValid returns True only while
' DispatchOrder_List still holds its ID and its expiry is in the future, and otherwise clears it
' to Nothing.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Services


Namespace DispatchOrder.List


    Module Grid_DATA

        Public Property CacheItem As CacheItem = Nothing

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If APSV.DataLayer.DispatchOrder_List.CacheExists(CacheItem.CacheItemID) = False Or _
               CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function

    End Module

End Namespace
