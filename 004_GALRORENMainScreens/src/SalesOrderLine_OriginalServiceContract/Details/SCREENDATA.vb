' Holds the cache item for the service contract combo box and reports whether that item can still
' be reused.
Namespace SalesOrderLine_OriginalServiceContract.Details
	Friend Module SCREENDATA



		Public Property OriginalServiceContractIDComboBox_CACHEITEM As GALROREN.Common.DAL.Framework.CacheItem

		Public Function IsValid() As Boolean

			' A Nothing item counts as valid here. Only a stored item that is gone from the cache
			' or has expired makes IsValid return False, and that item is then cleared.
			If Not OriginalServiceContractIDComboBox_CACHEITEM Is Nothing Then
				If Not GALROREN.Common.Helpers.APSV.DataLayer.ServiceContract_SimpleList.CacheExists(OriginalServiceContractIDComboBox_CACHEITEM.CacheItemID) Or OriginalServiceContractIDComboBox_CACHEITEM.ExpiryDateTime <= DateTime.Now Then
					OriginalServiceContractIDComboBox_CACHEITEM = Nothing
					Return False
				End If
			End If

			Return True

		End Function

	End Module
End Namespace
