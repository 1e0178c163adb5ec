Namespace SalesOrderLine_Quarantine.List

  ''' <summary>
  ''' Cache reference for the grid (SalesOrderLine_QuarantineList). One copy for the whole application, since this is
  ''' a module. Written after SalesOrderLine_ForeignAssetConfirmedDispatch.List.
  ''' </summary>
  Module Grid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    ''' <summary>
    ''' False when no entry is set, when the cache no longer holds it, or when its expiry is at or
    ''' before now.
    ''' </summary>
    Public Function IsValid() As Boolean

      If CacheItem Is Nothing Then Return False

      If GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_QuarantineList.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= Date.Now Then
        ' Cleared so the next call fails straight away at the Nothing check.
        CacheItem = Nothing
        Return False
      End If

      Return True

    End Function

  End Module

End Namespace
