' Checks whether the grid's single module-wide cache handle can still be used. The handle must be
' set, known to the matching data-layer cache and not expired; a stale handle is reset to Nothing.
Imports RalnoRo.DAL
Imports RalnoRo.PagingGrid.DAL
Imports GALROREN.Common.DAL
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.DAL.Objects
Imports GALROREN.Common.Helpers

Namespace SalesOrderLine_MissingFileRefID.List
Module Grid_DATA

#Region "Class Level Declarations"

#Region "Public Properties"

  Public Property CacheItem As CacheItem

#End Region

#End Region

#Region "Functions"

  Public Function IsValid() As Boolean
    If (CacheItem Is Nothing) Then
      Return False
    Else
      ' An expiry equal to Date.Now counts as expired, because the test is <=.
      If APSV.DataLayer.SalesOrderLine_MissingFileRefID.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        CacheItem = Nothing
        Return False
      Else
        Return True
      End If
    End If
  End Function

#End Region

End Module
End Namespace
