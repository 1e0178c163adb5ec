' Holds module-level cache handles shared by the debit line editor: one for the record data and
' one for the line-type list.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers.APSV.DataLayer
Namespace ClientInvoiceDebitLine.Editor
Module SCREENDATA

	Public Property CacheItem As CacheItem
	Public Property DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM As CacheItem


	''' <summary>
	''' Fails when the main handle is missing, absent from the data layer, or expired, where an
	''' expiry equal to now counts as expired. A missing list handle passes, but a stale one is
	''' cleared and fails the check.
	''' </summary>
	Public Function IsValid() As Boolean

		If CacheItem Is Nothing Then Return False
		If GALROREN.Common.Helpers.APSV.DataLayer.ClientInvoiceDebitLine.CacheExists(CacheItem.CacheItemID) = False OrElse CacheItem.ExpiryDateTime <= DateTime.Now Then
			CacheItem = Nothing
			Return False
		End If

		If DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (APSV.DataLayer.DebitCreditInvoiceLineType_SimpleList.CacheExists(DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.CacheItemID) = False OrElse DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
			DebitCreditInvoiceLineTypeIDComboBox_CACHEITEM = Nothing
			Return False
		End If

		Return True

	End Function

End Module
End Namespace
