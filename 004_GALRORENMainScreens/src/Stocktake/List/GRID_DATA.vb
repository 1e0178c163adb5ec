' Keeps the stocktake list grid's cache item, valid only if it is present, still held by the
' Stocktake_List cache and not yet expired.
Namespace Stocktake.List

    Friend Module Grid_DATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False

            If GALROREN.Common.Helpers.APSV.DataLayer.Stocktake_List.CacheExists(CacheItem.CacheItemID) = False OrElse
               (CacheItem.ExpiryDateTime <= DateTime.Now) Then

                ' Dropping the stale item makes later calls fail fast.
                CacheItem = Nothing

                Return False

            End If

            Return True

        End Function

    End Module

End Namespace
