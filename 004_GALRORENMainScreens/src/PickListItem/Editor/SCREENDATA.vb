' Holds one cache item shared by every user of this module. IsValid clears and rejects it once the
' data layer no longer has it or it has expired.
Namespace PickListItem.Editor

    Module SCREENDATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If ((GALROREN.Common.Helpers.APSV.DataLayer.PickListItem.CacheExists(CacheItem.CacheItemID) = False) Or (CacheItem.ExpiryDateTime <= DateTime.Now)) Then
                CacheItem = Nothing
                Return False
            End If

            Return True
        End Function

    End Module

End Namespace
