' Keeps the valid-import grid's cache item in a module-wide property and checks that it is still
' usable before it is read.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace SalesOrderLineImport.Details

Module SalesOrderLine_ValidImportGrid_DATA

#Region "Events"
#End Region

#Region "Properties"
  Public Property CacheItem As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If
    ' If the data layer no longer holds the entry, or its expiry has passed, the item is dropped,
    ' and later calls fail at the Nothing check.
    If APSV.DataLayer.SalesOrderLine_ValidImport.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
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
