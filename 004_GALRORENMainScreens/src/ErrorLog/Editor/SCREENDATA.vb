' Keeps the editor's cached error log data in one module-wide slot shared by every caller, and
' IsValid reports whether that data can still be used.
Option Strict On
Option Explicit On

Imports GALROREN.Common.Helpers
Imports GALROREN.Common.DAL.Framework

Namespace ErrorLog.Editor

Module SCREENDATA

    Private _CacheItem As CacheItem

    Public Property CacheItem() As CacheItem
        Get
            Return _CacheItem
        End Get
        Set(ByVal value As CacheItem)
            _CacheItem = value
        End Set
    End Property

    Public Function IsValid() As Boolean
        ' test screen data
        If CacheItem Is Nothing Then Return False
        If Not APSV.DataLayer.ErrorLog.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
            ' Clearing the slot means later checks fail at once on the Nothing test, without
            ' asking the data layer again.
            CacheItem = Nothing
            Return False
        End If
        Return True
    End Function

End Module
End Namespace
