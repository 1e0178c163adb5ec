' Holds one shared cached result for the screen and checks whether it can still be used, clearing
' it once it is gone or expired.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace ExcelImport_UndoDispatchApproval.Editor

    Module SCREENDATA
        Public Property CacheItem As CacheItem = Nothing

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then
                Return False
            End If

            ' Or evaluates both sides, so the data layer is queried even when the expiry has
            ' already passed. A stale item is set to Nothing, and later calls then return False at
            ' the first check.
            If (Not APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID)) Or (CacheItem.ExpiryDateTime <= DateTime.Now) Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
