' Keeps the screen's sales order cache item in a module-wide property and reports whether it still
' exists and is unexpired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Namespace SalesOrderLineImport.Details
Module SCREENDATA

#Region "Events"


#End Region

#Region "Properties"
  Public Property CacheItem As CacheItem

  Public Function IsValid() As Boolean
    If CacheItem Is Nothing Then
      Return False
    End If
    ' Both conditions are evaluated, and either one clears the stored item so that later callers
    ' see it as invalid.
    If APSV.DataLayer.SalesOrder.CacheExists(CacheItem.CacheItemID) = False Or CacheItem.ExpiryDateTime <= Date.Now Then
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
