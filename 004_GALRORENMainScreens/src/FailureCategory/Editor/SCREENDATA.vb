' Holds one module-wide cache item for the failure category editor and checks whether it is still
' usable.
Namespace FailureCategory.Editor

    Friend Module SCREENDATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            If CacheItem Is Nothing Then Return False
            ' Stale entries are cleared, so later calls return False at the first check.
            If Not GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True

        End Function
    End Module

End Namespace
