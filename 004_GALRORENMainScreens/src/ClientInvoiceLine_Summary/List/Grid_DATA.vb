' Holds the single shared cache item for the summary grid; IsValid clears it and returns False
' when it is missing, gone from the cache, or expired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers


Namespace ClientInvoiceLine_Summary.List
  Module Grid_DATA
    Public Property CacheItem As CacheItem = Nothing
    Public Function IsValid() As Boolean
      If CacheItem Is Nothing Then Return False
      If Not APSV.DataLayer.ClientInvoiceLine_Summary.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If
      Return True
    End Function
  End Module
End Namespace
