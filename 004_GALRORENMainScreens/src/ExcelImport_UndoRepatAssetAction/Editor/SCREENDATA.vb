' Shares one cached import item across the screen and checks whether it is still usable.
Option Strict On
Option Explicit On
Option Infer On

Namespace ExcelImport_UndoRepatAssetAction.Editor
Module SCREENDATA

    Public Property CacheItem As Common.DAL.Framework.CacheItem
    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then
            Return False
        End If

        ' A vanished cache entry, or an expiry at or before now, clears the item.
        If (Not Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
            CacheItem = Nothing
            Return False
        End If

        Return True

    End Function

End Module
End Namespace
