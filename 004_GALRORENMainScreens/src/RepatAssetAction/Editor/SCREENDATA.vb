' Keeps module-wide cache handles for the RepatAssetAction editor record and its two combo box
' lists. IsValid reports whether these handles are still usable by checking that each cache still
' exists in the data layer and that its expiry is after the current time, and it clears any stale
' handle.
Option Explicit On
Option Strict On

Namespace RepatAssetAction.Editor

    Module SCREENDATA

        Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem

        Public Property ClaimOwnershipYNAnswerIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem
        Public Property OwnerClientIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

        Public Function IsValid() As Boolean

            ' The main handle must be present, but either list handle may be Nothing and still
            ' pass.
            If CacheItem Is Nothing Then Return False
            If (Not Common.Helpers.APSV.DataLayer.RepatAssetAction.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now) Then
                CacheItem = Nothing
                Return False
            End If

            ' Checks stop at the first stale handle, so only that handle is cleared.
            If ClaimOwnershipYNAnswerIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(ClaimOwnershipYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or ClaimOwnershipYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                ClaimOwnershipYNAnswerIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            If OwnerClientIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not Common.Helpers.APSV.DataLayer.Client_OwnerList.CacheExists(OwnerClientIDComboBox_CACHEITEM.CacheItemID) Or OwnerClientIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
                OwnerClientIDComboBox_CACHEITEM = Nothing
                Return False
            End If

            Return True

        End Function

    End Module

End Namespace
