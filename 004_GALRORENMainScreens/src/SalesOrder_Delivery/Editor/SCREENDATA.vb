' Holds the sales order cache item shared by the editor; as a module, it is one value for every
' editor instance. IsValid clears it and returns False when the data layer no longer has it or its
' expiry time has passed.
Imports GALROREN.Common
Imports GALROREN.Common.Helpers

Namespace SalesOrder_Delivery.Editor
  Module SCREENDATA

    Public Property CacheItem As DAL.Framework.CacheItem

    'Check that the CacheItem exists and has not expired
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False

      If (Not DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= Date.Now) Then
        CacheItem = Nothing
        Return False
      End If

      Return True
    End Function

  End Module
End Namespace
