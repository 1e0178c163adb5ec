' Tracks the cache entry behind the filter panel's VAT type combo and reports whether it can still
' be reused. The check runs only while that combo is Permitted; otherwise IsValid returns True.
Imports RalnoRo.WinForms.Controls.Interfaces
Imports RalnoRo.WinForms.Security
Imports GALROREN.Common.RalnoRo.Main
Imports GALROREN.Common.Helpers


Namespace VatRate.List
	Module FILTER_PANEL_DATA

		Public Property VatTypeID_CACHEITEM As DAL.Framework.CacheItem

		Public Function IsValid(ByVal fields As Fields) As Boolean

			If fields.VatTypeIDFilterComboBox.ControlPermissions.CurrentPermissionType = RalnoRo.WinForms.Security.PermissionType.Permitted Then
				If VatTypeID_CACHEITEM Is Nothing Then Return False
				' A missing or expired entry is cleared, so later calls fail at the Nothing test.
				If Not APSV.DataLayer.VATType.CacheExists(VatTypeID_CACHEITEM.CacheItemID) Or VatTypeID_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					VatTypeID_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module
End Namespace
