' Keeps one grid cache entry for the whole module, and IsValid checks it and clears it once it
' goes stale.
Imports GALROREN.Common

Namespace SalesOrderLine_CheckIn.Details
Module Grid_DATA
    Public Property CacheItem As DAL.Framework.CacheItem

    Public Function IsValid() As Boolean
        If CacheItem Is Nothing Then
            Return False
        ElseIf Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_CheckedInList.CacheExists(CacheItem.CacheItemID) OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
            ' Clearing the entry makes later IsValid calls return False at once, without querying
            ' the data layer again.
            CacheItem = Nothing
            Return False
        Else
            Return True
        End If
    End Function

End Module
End Namespace
