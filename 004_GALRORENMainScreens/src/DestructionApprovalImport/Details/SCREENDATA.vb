' Three modules each hold one cached data item and check whether it is still usable: one for the
' screen and one for each import grid. IsValid returns False when no item is held. It also returns
' False when the matching data-layer cache no longer has the item's ID or its expiry time has
' passed, and in those two cases it clears the item so later calls return False straight away.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace DestructionApprovalImport.Details

    Module SCREENDATA
        Public Property CacheItem As CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            ' Or does not short-circuit, so CacheExists is queried even when the expiry check
            ' alone would already fail.
            If Not APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

    Module DestructionApproval_ValidImportGrid_DATA
        Public Property CacheItem As CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not APSV.DataLayer.DestructionApproval_ValidImport.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

    Module DestructionApproval_InvalidImportGrid_DATA
        Public Property CacheItem As CacheItem
        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If Not APSV.DataLayer.DestructionApproval_InvalidImport.CacheExists(CacheItem.CacheItemID) Or
                CacheItem.ExpiryDateTime <= DateTime.Now Then
                CacheItem = Nothing
                Return False
            End If
            Return True
        End Function
    End Module

End Namespace
