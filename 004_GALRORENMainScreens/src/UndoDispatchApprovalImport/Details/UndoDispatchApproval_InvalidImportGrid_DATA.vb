' Tracks the cache entry behind the invalid import grid. IsValid returns False and forgets the
' entry when it is missing, no longer in the data layer's cache, or past its expiry time.
Option Explicit On
Option Infer Off
Option Strict On

Imports GALROREN.Common.Helpers

Namespace UndoDispatchApprovalImport.Details

    Module UndoDispatchApproval_InvalidImportGrid_DATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If APSV.DataLayer.UndoDispatchApproval_InvalidImport.CacheExists(CacheItem.CacheItemID) = False _
            OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
