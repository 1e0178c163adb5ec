' Tracks the cache entry behind the valid import grid. IsValid clears it and returns False when
' the data layer no longer has it cached or its expiry time is now or earlier.
Option Explicit On
Option Infer Off
Option Strict On

Imports GALROREN.Common.Helpers

Namespace UndoDispatchApprovalImport.Details

    Module UndoDispatchApproval_ValidImportGrid_DATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If APSV.DataLayer.UndoDispatchApproval_ValidImport.CacheExists(CacheItem.CacheItemID) = False _
            OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
