' Holds the cached item behind the valid-import data and reports whether it can still be used,
' clearing it once it is stale.
Namespace ClientSIMIMEI.Details

Friend Module ClientSIMIMEI_ValidImportGrid_DATA
    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        End If

        ' Or evaluates both sides, so the expiry is read even when the cache no longer exists.
        If Not Common.Helpers.APSV.DataLayer.ClientSIMIMEI_ValidImport.CacheExists(CacheItem.CacheItemID) _
            Or CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing

            Return False
        End If

        Return True
    End Function
End Module

End Namespace
