' Holds module-wide cache handles for the editor, one for line type data and one for each combo
' box list. IsValid checks them against the data layer and clears any handle that is missing or
' expired, so later callers see Nothing.
Imports GALROREN.Main.DataLayer
Imports GALROREN.Common.DAL.Framework

Namespace DebitCreditInvoiceLineType.Editor

Module SCREENDATA

#Region " Properties "

	Property CacheItem As CacheItem
	Property InvoiceTypeIDComboBox_CACHEITEM As CacheItem
	Property NominalCodeIDComboBox_CACHEITEM As CacheItem
#End Region

#Region " Picker Procedures "
	Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		' Or evaluates both sides, so CacheExists runs even when the item has expired; either a
		' missing cache or an expiry at or before now fails the check.
		If Not GALROREN.Common.Helpers.APSV.DataLayer.DebitCreditInvoiceLineType.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			' Returning Nothing from a Boolean function yields False.
			Return Nothing
		End If

		' Combo caches are optional: a Nothing handle passes, and only a stale one fails and is
		' cleared.
		If Not InvoiceTypeIDComboBox_CACHEITEM Is Nothing Then
			If Not GALROREN.Common.Helpers.APSV.DataLayer.InvoiceType.CacheExists(InvoiceTypeIDComboBox_CACHEITEM.CacheItemID) Or InvoiceTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
				InvoiceTypeIDComboBox_CACHEITEM = Nothing
				Return Nothing
			End If
		End If

		If Not NominalCodeIDComboBox_CACHEITEM Is Nothing Then
			If Not GALROREN.Common.Helpers.APSV.DataLayer.NominalCode.CacheExists(NominalCodeIDComboBox_CACHEITEM.CacheItemID) Or NominalCodeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now Then
				NominalCodeIDComboBox_CACHEITEM = Nothing
				Return Nothing
			End If
		End If

		Return True

	End Function
#End Region

End Module

End Namespace
