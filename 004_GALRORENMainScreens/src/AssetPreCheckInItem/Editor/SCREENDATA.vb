' Keeps module-wide cache entries for the editor and reports whether they are still usable,
' dropping any entry found stale.
Namespace AssetPreCheckInItem.Editor
Friend Module SCREENDATA

    Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    Public Property WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem = Nothing

    Public Function IsValid() As Boolean

        If CacheItem Is Nothing Then Return False
        ' Or evaluates both sides, so CacheExists runs even when the entry has already expired;
        ' either condition clears the main entry.
        If Not GALROREN.Common.Helpers.APSV.DataLayer.AssetPreCheckInItem.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then

            CacheItem = Nothing
            Return False

        End If

        ' The combo box entry is optional and Nothing passes, but it is only checked once the main
        ' entry is valid, and a stale one fails the whole check.
        If Not WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM Is Nothing AndAlso (Not GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then

            WorkReqAtCheckInYNAnswerIDComboBox_CACHEITEM = Nothing
            Return False

        End If

        Return True

    End Function

End Module
End Namespace
