Imports GALROREN.Common.DAL
Imports GALROREN.Common.Helpers

Namespace StockLocation_HandlingUnit.Details
Module StockLocationMovement_HandlingUnitStockCageGrid_DATA
       ''' <summary>
       ''' One shared item for the whole process; IsValid is the gate that decides whether it may
       ''' still be used.
       ''' </summary>
       Public Property CacheItem As Framework.CacheItem


        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                ' Nothing here means it was never set or an earlier call found it stale.
                Return False
            ElseIf Not APSV.DataLayer.StockLocationMovement_HandlingUnitStockCageList.CacheExists(CacheItem.CacheItemID) Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then
                ' Clearing the stale item makes later calls fail early at the Nothing check.
                CacheItem = Nothing
                ' Either test alone is enough: a missing cache entry fails even with a future
                ' expiry, and a past expiry fails even when the entry still exists.
                Return False
            Else
                Return True
            End If
        End Function

End Module
End Namespace
