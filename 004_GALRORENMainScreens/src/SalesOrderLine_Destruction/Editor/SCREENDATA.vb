' Holds module-wide cache items for the destruction editor, shared by all callers, and checks
' whether they are still usable.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer

Namespace SalesOrderLine_Destruction.Editor
Module SCREENDATA
	Public Property CacheItem As CacheItem = Nothing
	Public Property SIMRecoveredYNAnswerIDComboBox_CACHEITEM As CacheItem = Nothing
	''' <summary>
	''' The main item is required, while the combo box item is checked only when set. A stale item
	''' is cleared to Nothing before False is returned.
	''' </summary>
	Public Function IsValid() As Boolean
		If (CacheItem Is Nothing) Then Return False
		' Or evaluates both sides, and an expiry equal to now counts as expired.
		If (Not GALROREN.Common.Helpers.APSV.DataLayer.Asset_Search.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now) Then
			CacheItem = Nothing
			Return False
		End If
		If (SIMRecoveredYNAnswerIDComboBox_CACHEITEM IsNot Nothing) Then
			If (Not GALROREN.Common.Helpers.APSV.DataLayer.YNAnswer_YesNo.CacheExists(SIMRecoveredYNAnswerIDComboBox_CACHEITEM.CacheItemID) Or SIMRecoveredYNAnswerIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				SIMRecoveredYNAnswerIDComboBox_CACHEITEM = Nothing
				Return False
			End If
		End If
		Return True
	End Function
End Module
End Namespace
