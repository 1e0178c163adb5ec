' Holds the screen's cached client import-count item and reports whether it is still usable,
' clearing it once stale.
Namespace ClientSIMIMEI.Details

Friend Module SCREENDATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both sides, so the expiry is read even when the cache is gone.
        If Not Common.Helpers.APSV.DataLayer.Client_ImportCount.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing

            Return False
        End If

        Return True
    End Function
End Module

End Namespace
