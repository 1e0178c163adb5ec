' Holds the cache item for the dispatch list grid and reports whether it is still usable.
Namespace DispatchOrder_Dispatch.List

    Module Grid_DATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            ' An expiry equal to now counts as expired.
            If GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_DispatchList.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If

        End Function

    End Module

End Namespace
