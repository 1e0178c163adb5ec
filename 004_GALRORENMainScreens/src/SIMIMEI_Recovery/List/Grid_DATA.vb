' Reports whether the grid's cached recovery list is still usable: a missing item fails, and one
' whose cache has vanished or expired is cleared so later checks fail at once.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers

Namespace SIMIMEI_Recovery.List

    Friend Module Grid_DATA

        Property CacheItem As CacheItem

        Function IsValid() As Boolean
            If CacheItem Is Nothing Then Return False

            If Not APSV.DataLayer.SIMIMEI_RecoveryList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
                CacheItem = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
