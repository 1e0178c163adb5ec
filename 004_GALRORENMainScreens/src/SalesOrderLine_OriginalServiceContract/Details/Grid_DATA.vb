Namespace SalesOrderLine_OriginalServiceContract.Details
	Friend Module Grid_DATA

		Public Function IsValid() As Boolean
			REM Check if Grid cache found, if not, refresh Grid

			If CacheItem Is Nothing Then
				' An unloaded grid is always invalid, unlike the combo check.
				Return False
			End If

			' Check if Grid cache exists and has not expired
			If Not GALROREN.Common.Helpers.APSV.DataLayer.SalesOrderLine_OriginalServiceContractList.CacheExists(CacheItem.CacheItemID) Or CacheItem.ExpiryDateTime <= DateTime.Now Then
				' Later calls also return False until the grid is reloaded.
				CacheItem = Nothing
				Return False
			End If

			Return True
		End Function

		Public Property CacheItem As GALROREN.Common.DAL.Framework.CacheItem


	End Module

End Namespace
