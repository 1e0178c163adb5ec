' Keeps the invalid-import grid's cache item in a module-wide property and checks that it is still
' usable before it is read.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace SalesOrderLineImport.Details

Module SalesOrderLine_InvalidImportGrid_DATA

#Region "Events"
#End Region

#Region "Properties"
  Public Property CacheItem As CacheItem
  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If
    ' A missing cache entry or an expiry at or before now clears the item, so later calls return
    ' False early until a new item is assigned.
    If APSV.DataLayer.SalesOrderLine_InvalidImport.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
      CacheItem = Nothing
      Return False
    End If
    Return True
  End Function
#End Region

#Region "Methods"
#End Region

End Module
End Namespace
