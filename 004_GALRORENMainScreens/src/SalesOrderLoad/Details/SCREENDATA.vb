' Shared cache handles for the sales order load details screen, with a check on whether they can
' still be used. IsValid tests the main cache item and the two combo box cache items against the
' data layer and their expiry times. It clears the first stale handle it finds and returns False.
Imports GALROREN.Common.DAL.Framework
Imports GALROREN.Common.Helpers
Imports RalnoRo.WinForms
Imports GALROREN.Common

Namespace SalesOrderLoad.Details

Friend Module SCREENDATA

	Public Property CacheItem As CacheItem

	Public Function IsValid() As Boolean
		If CacheItem Is Nothing Then Return False
		' Or evaluates both sides, so expiry is still compared when the cache entry exists; either
		' failure clears the handle.
		If Not APSV.DataLayer.SalesOrderLoad.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= Date.Now Then
			CacheItem = Nothing
			Return False
		End If
		' A combo cache item still set to Nothing counts as valid; only a set but stale one fails
		' the check.
		If LoadTypeIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.LoadType.CacheExists(LoadTypeIDComboBox_CACHEITEM.CacheItemID) Or LoadTypeIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
			LoadTypeIDComboBox_CACHEITEM = Nothing
			Return False
		End If
		If HaulierIDComboBox_CACHEITEM IsNot Nothing AndAlso (Not APSV.DataLayer.Haulier_BySalesOrderLoadTypeID.CacheExists(HaulierIDComboBox_CACHEITEM.CacheItemID) Or HaulierIDComboBox_CACHEITEM.ExpiryDateTime <= Date.Now) Then
			HaulierIDComboBox_CACHEITEM = Nothing
			Return False
		End If
		Return True
	End Function

#Region "ComboBoxes"

	'SalesOrderLoad.LoadTypeID
	Public Property LoadTypeIDComboBox_CACHEITEM As CacheItem
	'SalesOrderLoad.HaulierID
	Public Property HaulierIDComboBox_CACHEITEM As CacheItem

#End Region

End Module

End Namespace
