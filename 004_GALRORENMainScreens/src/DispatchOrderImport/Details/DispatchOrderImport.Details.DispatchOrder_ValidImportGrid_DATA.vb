' Keeps the valid-import grid's cache handle and reports whether it can still be used.
Namespace DispatchOrderImport.Details
Module DispatchOrder_ValidImportGrid_DATA
  Public Property CacheItem As Common.DAL.Framework.CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    Else
      ' Both conditions are always evaluated. A missing or expired cache drops the handle, so
      ' every later call returns False straight away.
      If Not GALROREN.Common.Helpers.APSV.DataLayer.DispatchOrder_ValidImport.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
        CacheItem = Nothing
        Return False
      End If
    End If

    Return True
  End Function
End Module
End Namespace
