' Module-level slot for the cached sales order line row. IsValid returns True only when the item
' is set, still exists in the data layer cache and has not expired, and clears it otherwise.
Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Silos

Namespace SalesOrderLine_AssetSerialNo.Editor

  Friend Module SCREENDATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then

        Return False

      ElseIf APSV.DataLayer.SalesOrderLine.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then

        CacheItem = Nothing
        Return False

      Else

        Return True

      End If

    End Function

  End Module

End Namespace
