' Holds the shared cache handle for the code-and-failure grid list. IsValid accepts it only while
' DataLayer still holds its ID and it has not expired, and clears it otherwise.
Imports GALROREN.Common
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.OverloadingExt

Namespace AssetServiceItem_CodeAndFailure.List
Friend Module Grid_DATA

#Region " DATA VARIABLES "

    Public Property CacheItem As CacheItem

#End Region

#Region " IsValid "

    Public Function IsValid() As Boolean

        ' No handle means nothing cached yet.
        If CacheItem Is Nothing Then Return False

        If (DataLayer.AssetServiceItem_CodeAndFailureList.CacheExists(CacheItem.CacheItemID) = False) _
        Or (CacheItem.ExpiryDateTime <= Date.Now) _
        Then
            ' The stale handle is dropped, so later calls fail fast.
            CacheItem = Nothing
            Return False
        End If

        Return True
    End Function

#End Region

End Module
End Namespace
