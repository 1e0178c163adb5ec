' Holds the shared cache item for the failure category list grid. IsValid returns False, and
' clears the item, when it is absent from the data layer cache or its expiry is at or before now.
Namespace FailureCategory.List
Friend Module Grid_DATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False

        If Not GALROREN.Common.Helpers.APSV.DataLayer.FailureCategory_List.CacheExists(CacheItem.CacheItemID) _
        Or Date.Compare(CacheItem.ExpiryDateTime, Date.Now) <= 0 Then

            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

End Module
End Namespace
