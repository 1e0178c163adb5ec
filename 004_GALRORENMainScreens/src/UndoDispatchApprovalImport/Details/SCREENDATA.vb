' Keeps one shared cache entry for the screen and reports whether it can still be used. IsValid
' drops the entry once the dispatch order data layer no longer holds it or it has expired.
Option Explicit On
Option Infer Off
Option Strict On

Imports GALROREN.Common.Helpers

Namespace UndoDispatchApprovalImport.Details

    Module SCREENDATA

        Public Property CacheItem As Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False
            If APSV.DataLayer.DispatchOrder.CacheExists(CacheItem.CacheItemID) = False _
            OrElse CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            Else
                Return True
            End If
        End Function

    End Module

End Namespace
