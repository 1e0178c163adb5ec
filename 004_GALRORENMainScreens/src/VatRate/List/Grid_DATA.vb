' Reports whether the grid's cached VAT rate data and its optional VAT type lookup can still be
' reused. The rate cache is required, and the type cache is checked only when it is set.
Imports RalnoRo.WinForms.Controls.Interfaces
Imports GALROREN.Common.RalnoRo.Main
Imports GALROREN.Common.Helpers


Namespace VatRate.List
	Module Grid_DATA

		Public Property CacheItem As DAL.Framework.CacheItem
		Public Property VATTypeID_CACHEITEM As DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			If CacheItem Is Nothing Then Return False
			If Not APSV.DataLayer.VATRate.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				CacheItem = Nothing
				Return False
			End If

			' A Nothing type cache counts as valid, and an expired or missing one is cleared.
			If VATTypeID_CACHEITEM IsNot Nothing _
			  AndAlso (Not APSV.DataLayer.VATType.CacheExists(VATTypeID_CACHEITEM.CacheItemID) Or VATTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now) Then
				VATTypeID_CACHEITEM = Nothing
				Return False
			End If

			Return True

		End Function

	End Module
End Namespace
